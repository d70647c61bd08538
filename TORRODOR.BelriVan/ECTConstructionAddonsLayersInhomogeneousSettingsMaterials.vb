Option Strict On
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization
Imports ECTMaterial = TORRODOR.BelriVan.ECTMaterial

#Region "Layersettings"
''' <summary>
''' One material share within a non-uniform layer: an absolute value, a percentage, the
''' effective percentage and the material's ID. Only public properties without XmlIgnore reach
''' the XML, so the Material object is never stored; only MaterialUniqueID is. Renaming a
''' property renames its element, and older files then load that value as its default.
''' </summary>
<Serializable()> _
<ComClass(ECTConstructionAddonsLayersInhomogeneousSettingsMaterials.ClassId, ECTConstructionAddonsLayersInhomogeneousSettingsMaterials.InterfaceId, ECTConstructionAddonsLayersInhomogeneousSettingsMaterials.EventsId)> _
Public Class ECTConstructionAddonsLayersInhomogeneousSettingsMaterials

    '--- INI-DATA ---

    <XmlIgnore()> Public Const ClassId As String = "9778D9D8-8915-404E-B686-C4E94E0E4E7E"
    ''' <summary>
    ''' COM clients bind to these IDs together with ClassId. Keep all three unchanged.
    ''' </summary>
    <XmlIgnore()> Public Const InterfaceId As String = "EA82BCE3-CC28-4749-AEB6-54C75F45FAF3"
    <XmlIgnore()> Public Const EventsId As String = "748E71E1-A3AF-4A18-8989-D3DA6991560C"

    Private absoluteValueField As Single
    Private procentualValueField As Single
    Private effectiveProcentualField As Single
    ''' <summary>
    ''' Both IDs start as "", so new instances write empty elements. XML that lacks them still
    ''' loads as "", because the initializers run before reading.
    ''' </summary>
    Private materialUniqueIDField As String = ""
    Private uniqueIDField As String = ""

    Public Property AbsoluteValue() As Single
        Get
            Return Me.absoluteValueField
        End Get
        Set(ByVal value As Single)
            Me.absoluteValueField = value
        End Set
    End Property
    Public Property ProcentualValue() As Single
        Get
            Return Me.procentualValueField
        End Get
        Set(ByVal value As Single)
            Me.procentualValueField = value
        End Set
    End Property

    ''' <summary>
    ''' Sets/gets the percentual effective value in the project related to total R (only this value used for calculatione) 
    ''' </summary>
    Public Property EffectiveProcentual() As Single
        Get
            Return Me.effectiveProcentualField
        End Get
        Set(ByVal value As Single)
            Me.effectiveProcentualField = value
        End Set
    End Property
    Public Property MaterialUniqueID() As String
        Get
            Return Me.materialUniqueIDField
        End Get
        Set(ByVal value As String)
            Me.materialUniqueIDField = value
        End Set
    End Property

    ''' <summary>
    ''' Sets/gets the unique ID for identification of instance
    ''' </summary>
    Public Property UniqueID() As String
        Get
            Return Me.uniqueIDField
        End Get
        Set(ByVal value As String)
            Me.uniqueIDField = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the XML serializer shared by all instances
    ''' </summary>
    ''' <returns>serializer</returns>
    Private Shared ReadOnly Property Serializer As XmlSerializer
        Get
            ' One serializer is built per type on first use, because constructing it is
            ' costly. All instances then share it.
            If sSerializer Is Nothing Then sSerializer = New XmlSerializer(GetType(ECTConstructionAddonsLayersInhomogeneousSettingsMaterials))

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
            ' Rewinding after serializing is required; otherwise ReadToEnd starts at the end
            ' and returns "". The reader's Dispose closes the MemoryStream too, so the second
            ' Dispose is a no-op.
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
    Public Shared Function Deserialize(xml As String, ByRef obj As ECTConstructionAddonsLayersInhomogeneousSettingsMaterials, ByRef exception As Exception) As Boolean
        ' Reset first, so that on failure obj stays Nothing and exception holds the cause. A
        ' Nothing xml also ends here as False rather than being thrown.
        exception = Nothing
        obj = Nothing

        Try
            obj = ECTConstructionAddonsLayersInhomogeneousSettingsMaterials.Deserialize(xml)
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
    Public Shared Function Deserialize(xml As String, ByRef obj As ECTConstructionAddonsLayersInhomogeneousSettingsMaterials) As Boolean
        Dim exception As Exception = Nothing
        Return ECTConstructionAddonsLayersInhomogeneousSettingsMaterials.Deserialize(xml, obj, exception)
    End Function

    ''' <summary>
    ''' Deserializes the class from XML data
    ''' </summary>
    ''' <param name="xml">XML data, which represents the class</param>
    ''' <returns>deserialized object</returns>
    Public Shared Function Deserialize(xml As String) As ECTConstructionAddonsLayersInhomogeneousSettingsMaterials
        Dim sr As StringReader = Nothing

        Try
            ' Deserialize the object from a string containing the XML data
            sr = New StringReader(xml)
            ' This throws InvalidOperationException when the root element does not match this
            ' type or a number can't be parsed. The Boolean overloads turn that into False.
            Return CType(ECTConstructionAddonsLayersInhomogeneousSettingsMaterials.Serializer.Deserialize(XmlReader.Create(sr)), ECTConstructionAddonsLayersInhomogeneousSettingsMaterials)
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
            ' This creates or truncates the file and writes UTF-8; a missing folder throws.
            ' The line break added by WriteLine is ignored when the XML is read back.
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
    Public Shared Function LoadFromFile(fileName As String, ByRef obj As ECTConstructionAddonsLayersInhomogeneousSettingsMaterials, ByRef exception As Exception) As Boolean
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
    Public Shared Function LoadFromFile(fileName As String, ByRef obj As ECTConstructionAddonsLayersInhomogeneousSettingsMaterials) As Boolean
        Dim exception As Exception = Nothing
        Return LoadFromFile(fileName, obj, exception)
    End Function

    ''' <summary>
    ''' Loads the class from file
    ''' </summary>
    ''' <param name="fileName">source filename</param>
    ''' <returns>deserialized object</returns>
    Public Shared Function LoadFromFile(fileName As String) As ECTConstructionAddonsLayersInhomogeneousSettingsMaterials
        Dim fs As FileStream = Nothing
        Dim sr As StreamReader = Nothing

        ' A missing file throws here. The file is read fully and closed before Deserialize
        ' runs, so parse errors occur after the handle is released. On a loaded instance,
        ' Material is Nothing.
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
    Public Overridable Function Clone() As ECTConstructionAddonsLayersInhomogeneousSettingsMaterials
        ' This is a shallow copy. The clone and the original share the same Material object,
        ' so changes made through it are seen by both. The Single and string fields are
        ' independent.
        Return CType(Me.MemberwiseClone(), ECTConstructionAddonsLayersInhomogeneousSettingsMaterials)
    End Function

    Private mVarMaterial As ECTMaterial

    ''' <summary>
    ''' This property is neither written to nor read from XML. It is Nothing after Deserialize
    ''' or LoadFromFile until it is set again; only MaterialUniqueID is persisted.
    ''' </summary>
    <XmlIgnore()> _
    Public Property Material As ECTMaterial
        Get
            Return Me.mVarMaterial
        End Get
        Set(value As ECTMaterial)
            Me.mVarMaterial = value
        End Set
    End Property

End Class

#End Region
