Option Strict On
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization

#Region "Physics"
''' <summary>
''' Thermal values of a construction. The properties u and thickness are lower case, and XML
''' element names follow them exactly. Changing their case or name renames the elements, and
''' older files would then load those values as 0.
''' </summary>
<Serializable()> _
<ComClass(ECTConstructionAddonsPhysics.ClassId, ECTConstructionAddonsPhysics.InterfaceId, ECTConstructionAddonsPhysics.EventsId)> _
Public Class ECTConstructionAddonsPhysics

    '--- INI-DATA ---

    <XmlIgnore()> Public Const ClassId As String = "B67C95BE-1676-4FEA-B156-DCA03FEA3E80"
    ''' <summary>
    ''' COM clients bind to these IDs together with ClassId. Keep them fixed.
    ''' </summary>
    <XmlIgnore()> Public Const InterfaceId As String = "D62EB522-E5E7-40BC-922F-5D0B07B884A6"
    <XmlIgnore()> Public Const EventsId As String = "DE757BCB-ED32-4666-A228-E34F55C0035C"

    Private uField As System.Single
    Private thicknessField As System.Single
    Private rS_iField As System.Single
    Private rS_eField As System.Single
    ''' <summary>
    ''' Boolean and Single fields default to False and 0. Any element missing from the XML
    ''' leaves that value at False or 0.
    ''' </summary>
    Private calcUWertENISO6946R_uIncludeIntoCalcField As Boolean
    Private calcUWertENISO6946R_uField As System.Single
    ''' <summary>
    ''' R, RT_1, RT_2, RT and CalcUWertENISO6946R_u are plain stored values. Nothing in this
    ''' class derives them from the other fields, so they change only when set.
    ''' </summary>
    Private rField As Single
    ''' <summary>
    ''' XML stores this by the enum member's name. Renaming a member of ENUMThermalMassInputType
    ''' makes existing files fail to load, and an unknown name throws on reading.
    ''' </summary>
    Private thermalMassInputTypeField As ENUMThermalMassInputType
    Private thermalMassInsideField As Single
    Private thermalMassOutsideField As Single
    ''' <summary>
    ''' The text fields start as "" rather than Nothing, so new instances write empty elements.
    ''' Loading XML without them still gives "".
    ''' </summary>
    Private thermalMassFreeInputInfoField As String = ""
    Private rT_1Field As Single
    Private rT_2Field As Single
    Private rtField As Single
    Private u_infoField As String = ""
    Private uDirectAsLayerField As Boolean


    ''' <summary>
    ''' sets/gets direct specified thermal transmittance
    ''' </summary>
    Public Property u() As System.Single
        Get
            Return Me.uField
        End Get
        Set(value As System.Single)
            Me.uField = value
        End Set
    End Property

    ''' <summary>
    ''' Sets/gets the total thickness of the construction for calculation in [m]
    ''' </summary>
    Public Property thickness() As Single
        Get
            Return Me.thicknessField
        End Get
        Set(ByVal value As Single)
            Me.thicknessField = value
        End Set
    End Property

    ''' <summary>
    ''' sets/gets surface resistance (e.g. [Gebäudephysik: DIN EN ISO 6946:1997])
    ''' </summary>
    Public Property RS_i() As System.Single
        Get
            Return Me.rS_iField
        End Get
        Set(ByVal value As System.Single)
            Me.rS_iField = value
        End Set
    End Property

    ''' <summary>
    ''' sets/gets surface resistance (e.g. [Gebäudephysik: DIN EN ISO 6946:1997])
    ''' </summary>
    Public Property RS_e() As System.Single
        Get
            Return Me.rS_eField
        End Get
        Set(ByVal value As System.Single)
            Me.rS_eField = value
        End Set
    End Property

    ''' <summary>
    ''' Flag if automatically calculated u-value by DIN EN ISO 6946 should be included in calculation or not
    ''' </summary>
    Public Property CalcUWertENISO6946R_uIncludeIntoCalc() As Boolean
        Get
            Return Me.calcUWertENISO6946R_uIncludeIntoCalcField
        End Get
        Set(ByVal value As Boolean)
            Me.calcUWertENISO6946R_uIncludeIntoCalcField = value
        End Set
    End Property

    ''' <summary>
    ''' Sets/gets the calculated result u-value for the fully layered construction from the DIN EN ISO 6946
    ''' </summary>
    Public Property CalcUWertENISO6946R_u() As System.Single
        Get
            Return Me.calcUWertENISO6946R_uField
        End Get
        Set(ByVal value As System.Single)
            Me.calcUWertENISO6946R_uField = value
        End Set
    End Property

    ''' <summary>
    ''' sets the value needed by the frontend for sorting
    ''' </summary>
    Public Property R() As Single
        Get
            Return Me.rField
        End Get
        Set(ByVal value As Single)
            Me.rField = value
        End Set
    End Property

    ''' <summary>
    ''' Sets/gets where the actual values in the ECTLayer.physics take place
    ''' </summary>
    Public Property ThermalMassInputType() As ENUMThermalMassInputType
        Get
            Return Me.thermalMassInputTypeField
        End Get
        Set(ByVal value As ENUMThermalMassInputType)
            Me.thermalMassInputTypeField = value
        End Set
    End Property
    Public Property ThermalMassInside() As Single
        Get
            Return Me.thermalMassInsideField
        End Get
        Set(ByVal value As Single)
            Me.thermalMassInsideField = value
        End Set
    End Property
    Public Property ThermalMassOutside() As Single
        Get
            Return Me.thermalMassOutsideField
        End Get
        Set(ByVal value As Single)
            Me.thermalMassOutsideField = value
        End Set
    End Property

    ''' <summary>
    ''' Sets/gets the free text of the specific thermal mass values
    ''' </summary>
    Public Property ThermalMassFreeInputInfo() As String
        Get
            Return Me.thermalMassFreeInputInfoField
        End Get
        Set(ByVal value As String)
            Me.thermalMassFreeInputInfoField = value
        End Set
    End Property

    ''' <summary>
    ''' Sets/gets the time delay of the inner wall side based on DIN EN ISO 13786:2008
    ''' </summary>
    Public Property RT_1() As Single
        Get
            Return Me.rT_1Field
        End Get
        Set(ByVal value As Single)
            Me.rT_1Field = value
        End Set
    End Property

    ''' <summary>
    ''' Sets/gets the time delay of the outer wall side based on DIN EN ISO 13786:2008
    ''' </summary>
    Public Property RT_2() As Single
        Get
            Return Me.rT_2Field
        End Get
        Set(ByVal value As Single)
            Me.rT_2Field = value
        End Set
    End Property

    ''' <summary>
    ''' Sets/gets the time delay of the whole construction based on DIN EN ISO 13786:2008
    ''' </summary>
    Public Property RT() As Single
        Get
            Return Me.rtField
        End Get
        Set(ByVal value As Single)
            Me.rtField = value
        End Set
    End Property

    ''' <summary>
    ''' sets/gets free comment text between brackets that will be displayed at the end u-value
    ''' </summary>
    Public Property u_info() As String
        Get
            Return Me.u_infoField
        End Get
        Set(ByVal value As String)
            Me.u_infoField = value
        End Set
    End Property

    ''' <summary>
    ''' Sets/gets whether the specified thermal transmittance is already contained in the construction as layer and is to be used for Areas 
    ''' </summary>
    Public Property uDirectAsLayer() As Boolean
        Get
            Return Me.uDirectAsLayerField
        End Get
        Set(ByVal value As Boolean)
            Me.uDirectAsLayerField = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the XML serializer shared by all instances
    ''' </summary>
    ''' <returns>serializer</returns>
    Private Shared ReadOnly Property Serializer As XmlSerializer
        Get
            ' The serializer is built once per type on first use, because construction is
            ' costly. All instances share it.
            If sSerializer Is Nothing Then sSerializer = New XmlSerializer(GetType(ECTConstructionAddonsPhysics))

            ' Initialize serializer, types and serializer are shared for all instances
            Return sSerializer
        End Get
    End Property
    Private Shared sSerializer As XmlSerializer

    ''' <summary>
    ''' Serializes the class to XML data
    ''' </summary>
    ''' <returns>serialized data</returns>
    Public Overridable Function Serialize() As String
        Dim ms As MemoryStream = Nothing
        Dim sr As StreamReader = Nothing

        Try
            ' Serializing leaves the stream at its end, so the Seek below is needed before
            ' reading; without it the result is "". Disposing the reader also closes the
            ' MemoryStream, so the second Dispose does nothing.
            ms = New MemoryStream

            ' Serialize this class into a MemoryStream
            Serializer.Serialize(ms, Me)

            ' Set the stream position to the beginning of the stream
            ms.Seek(0, SeekOrigin.Begin)

            ' Read the stream into a StreamReader
            sr = New StreamReader(ms)

            ' Return the XML data in a string.
            Serialize = sr.ReadToEnd

        Finally
            ' Cleanup
            If sr IsNot Nothing Then sr.Dispose()
            If ms IsNot Nothing Then ms.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Deserializes the class from XML data
    ''' </summary>
    ''' <param name="xml">XML data, which represents the class</param>
    ''' <param name="obj">deserialized object</param>
    ''' <param name="exception">contains information about the error</param>
    ''' <returns>false if an error appears while deserializing</returns>
    Public Shared Function Deserialize(xml As String, ByRef obj As ECTConstructionAddonsPhysics, ByRef exception As Exception) As Boolean
        ' Reset first, so that on failure obj is Nothing and exception holds the cause. All
        ' exceptions are caught, including the one raised for a Nothing xml, and reported as
        ' False.
        exception = Nothing
        obj = Nothing

        Try
            obj = ECTConstructionAddonsPhysics.Deserialize(xml)
            Return True
        Catch exc As Exception
            exception = exc
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deserializes the class from XML data
    ''' </summary>
    ''' <param name="xml">XML data, which represents the class</param>
    ''' <param name="obj">deserialized object</param>
    Public Shared Function Deserialize(xml As String, ByRef obj As ECTConstructionAddonsPhysics) As Boolean
        Dim exception As Exception = Nothing
        Return ECTConstructionAddonsPhysics.Deserialize(xml, obj, exception)
    End Function

    ''' <summary>
    ''' Deserializes the class from XML data
    ''' </summary>
    ''' <param name="xml">XML data, which represents the class</param>
    ''' <returns>deserialized object</returns>
    Public Shared Function Deserialize(xml As String) As ECTConstructionAddonsPhysics
        Dim sr As StringReader = Nothing

        Try
            ' Deserialize the object from a string containing the XML data
            sr = New StringReader(xml)
            ' The root element must match the one Serialize writes for this type. A wrong
            ' root, malformed XML, an unparsable number or an unknown enum name throws
            ' InvalidOperationException.
            Return CType(ECTConstructionAddonsPhysics.Serializer.Deserialize(XmlReader.Create(sr)), ECTConstructionAddonsPhysics)
        Finally
            If sr IsNot Nothing Then sr.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Serializes the class to file
    ''' </summary>
    ''' <param name="fileName">destination filename</param>
    ''' <param name="exception">contains information when saving fails</param>
    ''' <returns>false if saving not was successfull</returns>
    Public Overridable Function SaveToFile(fileName As String, ByRef exception As Exception) As Boolean
        ' initialise
        exception = Nothing

        Try
            ' save to file
            Me.SaveToFile(fileName)
            Return True

        Catch exc As Exception
            exception = exc
            Return False
        End Try
    End Function

    ''' <summary>
    ''' serializes the class to file
    ''' </summary>
    ''' <param name="fileName">destination filename</param>
    Public Overridable Sub SaveToFile(fileName As String)
        Dim sw As StreamWriter = Nothing

        Try
            Dim data As String = Me.Serialize()
            Dim fi As FileInfo = New FileInfo(fileName)
            ' CreateText creates the file or overwrites an existing one as UTF-8, and throws
            ' when the folder does not exist. The Finally releases the handle even if
            ' WriteLine fails.
            sw = fi.CreateText()
            sw.WriteLine(data)
            sw.Close()


        Finally
            If sw IsNot Nothing Then sw.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Loads the class from file
    ''' </summary>
    ''' <param name="fileName">source filename</param>
    ''' <param name="obj">deserialized object</param>
    ''' <param name="exception">contains the exception, when loading fails</param>
    ''' <returns>false if loading fails</returns>
    Public Shared Function LoadFromFile(fileName As String, ByRef obj As ECTConstructionAddonsPhysics, ByRef exception As Exception) As Boolean
        ' initialise
        exception = Nothing
        obj = Nothing

        Try
            obj = LoadFromFile(fileName)
            Return True

        Catch exc As Exception
            exception = exc
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Loads the class from file
    ''' </summary>
    ''' <param name="fileName">source filename</param>
    ''' <param name="obj">deserialized object</param>
    ''' <returns>false if loading fails</returns>
    Public Shared Function LoadFromFile(fileName As String, ByRef obj As ECTConstructionAddonsPhysics) As Boolean
        Dim exception As Exception = Nothing
        Return LoadFromFile(fileName, obj, exception)
    End Function

    ''' <summary>
    ''' Loads the class from file
    ''' </summary>
    ''' <param name="fileName">source filename</param>
    ''' <returns>deserialized object</returns>
    Public Shared Function LoadFromFile(fileName As String) As ECTConstructionAddonsPhysics
        Dim fs As FileStream = Nothing
        Dim sr As StreamReader = Nothing

        ' FileMode.Open throws when the file is missing. The text is read completely and the
        ' file closed before parsing, so invalid XML fails with the file already released.
        Try
            ' create a new file stream for reading data
            fs = New FileStream(fileName, FileMode.Open, FileAccess.Read)

            ' read the contents of the file into a stream reader
            sr = New StreamReader(fs)

            ' get xml-data
            Dim data As String = sr.ReadToEnd

            ' close file- and datastream
            sr.Close()
            fs.Close()

            Return Deserialize(data)

        Finally
            If fs IsNot Nothing Then fs.Dispose()
            If sr IsNot Nothing Then sr.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Clones the class 
    ''' </summary>
    ''' <returns>cloned class</returns>
    Public Overridable Function Clone() As ECTConstructionAddonsPhysics
        ' All fields are value types, an enum or immutable strings, so this shallow copy is
        ' fully independent of the original.
        Return CType(Me.MemberwiseClone(), ECTConstructionAddonsPhysics)
    End Function

    ''' <summary>
    ''' XmlSerializer and COM both create instances through this public parameterless
    ''' constructor. The values set here are therefore the defaults for anything the XML leaves
    ''' out; it must stay public and parameterless for both.
    ''' </summary>
    Public Sub New()

        ' Set explicitly, so that the default does not depend on which member of
        ' ENUMThermalMassInputType has the value 0.
        Me.ThermalMassInputType = ENUMThermalMassInputType.NOT_DEFINED
        Me.ThermalMassInside = 0
        Me.ThermalMassOutside = 0
        Me.ThermalMassFreeInputInfo = ""
    End Sub

End Class

#End Region
