' Describes the allowed values of a material measurement in three ways: a type flag, optional Min
' and Max bounds, and a nested list of discrete values. It has the same XML round trip as the
' other material classes. Serialize and SaveToFile turn the object into XML text or a file, and
' Deserialize and LoadFromFile rebuild it. A single shared XmlSerializer is created on first use.
' Whether Min and Max appear in the XML depends on their Specified flags, not on their values.
Imports System.IO
Imports System.Xml.Serialization
''' <summary>
''' COM exposure uses the three GUIDs below. Serializable has no effect on the XmlSerializer round
''' trip.
''' </summary>
<System.Serializable(), ComClass(ECTMaterialMeasurePossibilities.ClassId, ECTMaterialMeasurePossibilities.InterfaceId, ECTMaterialMeasurePossibilities.EventsId)> Public Class ECTMaterialMeasurePossibilities

    Public Const ClassId As String = "2A8AC46C-013A-4013-B57E-06CC9308920D"
    Public Const InterfaceId As String = "0FEE99E0-3982-4F18-B59B-472284582D41"
    Public Const EventsId As String = "F9DC5DC5-EF74-43CF-A960-82AD298BDC67"

    ''' <summary>
    ''' Type is written to the XML as the name of an ENUMMaterialMeasurePossibilitiesType member and
    ''' starts at that enum's zero value.
    ''' </summary>
    Private typeField As ENUMMaterialMeasurePossibilitiesType

    Private minField As Single
    ''' <summary>
    ''' XmlSerializer treats a Boolean property named MinSpecified as the presence flag for Min.
    ''' When the flag is False, the Min element is left out of the XML. When a document containing
    ''' Min is read, the flag is set to True.
    ''' </summary>
    Private minFieldSpecified As Boolean

    Private maxField As Single
    Private maxFieldSpecified As Boolean

    Private possibleValuesField As ECTMaterialMeasurePossibilitiesPossibleValues

    Public Property Type() As ENUMMaterialMeasurePossibilitiesType
        Get
            Return Me.typeField
        End Get
        Set(ByVal value As ENUMMaterialMeasurePossibilitiesType)
            Me.typeField = value
        End Set
    End Property

    Public Property Min() As Single
        Get
            Return Me.minField
        End Get
        Set(ByVal value As Single)
            ' Assigning Min does not set MinSpecified. A caller who wants the bound saved must
            ' also set MinSpecified = True, otherwise Serialize drops it.
            Me.minField = value
        End Set
    End Property

    ''' <summary>
    ''' XmlIgnore keeps the flag itself out of the XML. XmlSerializer still uses it to decide
    ''' whether Min is written.
    ''' </summary>
    <XmlIgnoreAttribute()> _
    Public Property MinSpecified() As Boolean
        Get
            Return Me.minFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.minFieldSpecified = value
        End Set
    End Property

    Public Property Max() As Single
        Get
            Return Me.maxField
        End Get
        Set(ByVal value As Single)
            ' Max works like Min: it is written only when MaxSpecified is True, so a bound of 0
            ' with the flag set is kept, and any value with the flag clear is lost.
            Me.maxField = value
        End Set
    End Property

    <XmlIgnoreAttribute()> _
    Public Property MaxSpecified() As Boolean
        Get
            Return Me.maxFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.maxFieldSpecified = value
        End Set
    End Property

    ''' <summary>
    ''' When PossibleValues is Nothing, no element is written, and loading the XML again leaves the
    ''' property as Nothing.
    ''' </summary>
    Public Property PossibleValues() As ECTMaterialMeasurePossibilitiesPossibleValues
        Get
            Return Me.possibleValuesField
        End Get
        Set(ByVal value As ECTMaterialMeasurePossibilitiesPossibleValues)
            Me.possibleValuesField = value
        End Set
    End Property

#Region " Serialize/Deserialize "

    ''' <summary>
    ''' Internal Serializer to serialize this class
    ''' </summary>
    Private Shared sSerializer As XmlSerializer

    ''' <summary>
    ''' Returns the current serializer and created it if does not exist
    ''' </summary>
    Private Shared ReadOnly Property Serializer() As XmlSerializer
        Get
            ' The serializer is created once and kept in the shared field for every later call.
            If (sSerializer Is Nothing) Then sSerializer = New XmlSerializer(GetType(ECTMaterialMeasurePossibilities))
            Return sSerializer
        End Get
    End Property

    ''' <summary>
    ''' Serialize current object
    ''' </summary>
    Public Overridable Function Serialize() As String

        Dim stream As MemoryStream = Nothing
        Dim streamReader As StreamReader = Nothing

        Try
            stream = New MemoryStream
            Serializer.Serialize(stream, Me)
            ' The stream is rewound so ReadToEnd reads the XML that was just written rather than
            ' nothing.
            stream.Seek(0, SeekOrigin.Begin)
            streamReader = New StreamReader(stream)
            Return streamReader.ReadToEnd()
        Finally
            If (Not streamReader Is Nothing) Then streamReader.Dispose()
            If (Not stream Is Nothing) Then stream.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Deserialize a xml-string to a object
    ''' </summary>
    ''' <returns>True, if successful, otherwise false</returns>
    Public Shared Function Deserialize(ByVal xml As String, _
                                       ByRef obj As ECTMaterialMeasurePossibilities, _
                                       ByRef exception As Exception) As Boolean

        exception = Nothing
        ' obj is cleared before the attempt, so a failed call never leaves an earlier object in
        ' the caller's variable.
        obj = Nothing

        Try
            obj = Deserialize(xml)
            Return True
        Catch ex As Exception
            exception = ex
        End Try

        Return False

    End Function

    Public Shared Function Deserialize(ByVal xml As String, _
                                       ByRef obj As ECTMaterialMeasurePossibilities) As Boolean

        ' The literal Nothing is passed through a temporary variable, so the caught exception is
        ' dropped and only the Boolean result reaches the caller.
        Return Deserialize(xml, obj, Nothing)

    End Function

    Public Shared Function Deserialize(ByVal xml As String) As ECTMaterialMeasurePossibilities

        Dim stringReader As StringReader = Nothing

        Try
            stringReader = New StringReader(xml)
            ' The root element must be ECTMaterialMeasurePossibilities. Text that is wrong or
            ' malformed raises an InvalidOperationException.
            Return CType(Serializer.Deserialize(System.Xml.XmlReader.Create(stringReader)), ECTMaterialMeasurePossibilities)
        Finally
            If (Not stringReader Is Nothing) Then stringReader.Dispose()
        End Try

    End Function

#End Region

#Region " Save and Load to/from file "

    ''' <summary>
    ''' Save the current configuration to the data file
    ''' </summary>
    ''' <returns>True if successful, otherwise false</returns>
    Public Overridable Function SaveToFile(ByVal fileName As String, ByRef exception As Exception) As Boolean

        exception = Nothing

        Try
            Call Me.SaveToFile(fileName)
            Return True
        Catch ex As Exception
            exception = ex
        End Try

        Return False

    End Function
    ''' <summary>
    ''' Save the current object to the data file
    ''' </summary>
    Public Overridable Sub SaveToFile(ByVal fileName As String)

        Dim streamWriter As StreamWriter = Nothing

        Try
            ' Serializing before CreateText means a failure here leaves any existing file
            ' untouched.
            Dim xml As String = Serialize()
            Dim fileInfo As New FileInfo(fileName)
            streamWriter = fileInfo.CreateText()
            streamWriter.WriteLine(xml)
            streamWriter.Close()
        Finally
            If (Not streamWriter Is Nothing) Then streamWriter.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Loads an item
    ''' </summary>
    ''' <returns>True if successful, otherwise false</returns>
    Public Shared Function LoadFromFile(ByVal fileName As String, _
                                        ByRef obj As ECTMaterialMeasurePossibilities, _
                                        ByRef exception As Exception) As Boolean

        exception = Nothing
        obj = Nothing

        Try
            obj = LoadFromFile(fileName)
            Return True
        Catch ex As Exception
            exception = ex
        End Try

        Return False

    End Function

    Public Shared Function LoadFromFile(ByVal fileName As String, _
                                        ByRef obj As ECTMaterialMeasurePossibilities) As Boolean

        Return LoadFromFile(fileName, obj, Nothing)

    End Function

    Public Shared Function LoadFromFile(ByVal fileName As String) As ECTMaterialMeasurePossibilities

        Dim fileStream As FileStream = Nothing
        Dim streamReader As StreamReader = Nothing

        Try

            ' Opening the file read-only with FileMode.Open throws if the file is missing. The
            ' Boolean overloads report that as False with the exception.
            fileStream = New FileStream(fileName, FileMode.Open, FileAccess.Read)
            streamReader = New StreamReader(fileStream)
            Dim xml As String = streamReader.ReadToEnd()
            streamReader.Close()
            fileStream.Close()

            Return Deserialize(xml)

        Finally
            If (Not fileStream Is Nothing) Then fileStream.Dispose()
            If (Not streamReader Is Nothing) Then streamReader.Dispose()
        End Try

    End Function

#End Region


    Public Overridable Function Clone() As ECTMaterialMeasurePossibilities
        ' The copy is shallow. Clone and original share one PossibleValues object, so a value
        ' added through either one is seen by both.
        Return Me.MemberwiseClone()
    End Function

    End Class
