''' <summary>
''' Holds one shape's data (name, a type from ENUMECTGeometryShapeType, an integer sign, a parameter
''' string, an area value and an identifier); ECTGeometryArea keeps these in its BruttoArea array. A
''' shape can also be turned to XML on its own. Serialize and Deserialize go through one cached
''' serializer. The file methods build on those two. Each Boolean overload catches what its throwing
''' counterpart raises and returns it through a ByRef parameter.
''' </summary>
<System.Serializable(), ComClass(ECTGeometryShape.ClassId, ECTGeometryShape.InterfaceId, ECTGeometryShape.EventsId)> _
Public Class ECTGeometryShape

#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "C1247D5C-A3BB-47E8-BB22-BE9C7F6EA44F"
    Public Const InterfaceId As String = "85B09EF0-1193-4B4F-A8D8-91DF99F56D46"
    Public Const EventsId As String = "0D706925-A3D2-431B-901C-CFF8A3E0B785"
#End Region

#Region "Attributes"
    ''' <summary>
    ''' Strings start as "" so they are written as empty elements and read back as "" when absent;
    ''' Sign and Area default to 0, and the type to the enum's zero value.
    ''' </summary>
    Private nameField As String = ""
    Private typeField As ENUMECTGeometryShapeType
    Private signField As Integer
    Private parametersField As String = ""
    Private areaField As Single
    Private uniqueIDField As String = ""

    Public Property Name() As String
        Get
            Return nameField
        End Get
        Set(ByVal value As String)
            nameField = value
        End Set
    End Property

    ''' <summary>
    ''' The brackets let the keyword Type serve as a property name; XmlSerializer writes the enum as
    ''' its member name text.
    ''' </summary>
    Public Property [Type]() As ENUMECTGeometryShapeType
        Get
            Return typeField
        End Get
        Set(ByVal value As ENUMECTGeometryShapeType)
            typeField = value
        End Set
    End Property

    Public Property Sign() As Integer
        Get
            Return signField
        End Get
        Set(ByVal value As Integer)
            signField = value
        End Set
    End Property

    Public Property Parameters() As String
        Get
            Return parametersField
        End Get
        Set(ByVal value As String)
            parametersField = value
        End Set
    End Property

    Public Property Area() As Single
        Get
            Return areaField
        End Get
        Set(ByVal value As Single)
            areaField = value
        End Set
    End Property

    Public Property UniqueID() As String
        Get
            Return uniqueIDField
        End Get
        Set(ByVal value As String)
            uniqueIDField = value
        End Set
    End Property
#End Region

#Region "Public Methods"
    ''' <summary>
    ''' Cached separately from ECTGeometryArea's serializer; it is used only when a shape is
    ''' serialized standalone, while a shape nested in an area's XML is handled by the area's
    ''' serializer.
    ''' </summary>
    Private Shared ReadOnly Property Serializer() As System.Xml.Serialization.XmlSerializer
        Get
            If sSerializer Is Nothing Then
                sSerializer = New System.Xml.Serialization.XmlSerializer(GetType(ECTGeometryShape))
            End If
            Return sSerializer
        End Get
    End Property
    Private Shared sSerializer As System.Xml.Serialization.XmlSerializer

    ''' <summary>
    ''' Method to convert the current object to xml
    ''' </summary>
    ''' <returns>xml string</returns>
    ''' <remarks></remarks>
    Public Overridable Function Serialize() As String

        Dim stream As System.IO.StreamReader = Nothing
        Dim ms As System.IO.MemoryStream = Nothing
        Dim outString As String

        ms = Nothing
        Try
            ms = New System.IO.MemoryStream
            Serializer.Serialize(ms, Me)
            ' Rewinds the stream, which sits at its end after writing; otherwise ReadToEnd would
            ' return an empty string.
            ms.Seek(0, System.IO.SeekOrigin.Begin)
            stream = New System.IO.StreamReader(ms)
            outString = stream.ReadToEnd()
        Finally
            If (Not stream Is Nothing) Then
                stream.Dispose()
            End If

            If (Not ms Is Nothing) Then
                ' Disposing the reader already disposed ms; this covers the case where Serialize
                ' threw before the reader was created.
                ms.Dispose()
            End If
        End Try

        Return outString

    End Function

    ''' <summary>
    ''' Function to reconstruct an object from xml string
    ''' </summary>
    ''' <param name="xml"></param>
    ''' <returns>Success?</returns>
    ''' <remarks></remarks>
    Public Shared Function Deserialize(ByVal xml As String, ByRef obj As ECTGeometryShape, ByRef exception As Exception) As Boolean

        exception = Nothing
        ' Cleared up front, so a failed parse leaves obj as Nothing and exception holding the
        ' cause.
        obj = Nothing
        Try
            obj = Deserialize(xml)
            Return True
        Catch ex As Exception
            exception = ex
            Return False
        End Try

    End Function
    Public Shared Function Deserialize(ByVal xml As String, ByRef obj As ECTGeometryShape) As Boolean

        ' The exception is discarded; only the False result signals failure.
        Return Deserialize(xml, obj, Nothing)

    End Function
    Public Shared Function Deserialize(ByVal xml As String) As ECTGeometryShape

        Dim stream As System.IO.StringReader = Nothing
        Dim outObj As ECTGeometryShape

        Try
            stream = New System.IO.StringReader(xml)
            ' Nothing for xml, malformed XML or a root element that is not a shape all throw here
            ' and reach the caller.
            outObj = CType(Serializer.Deserialize(System.Xml.XmlReader.Create(stream)), ECTGeometryShape)
        Finally
            If (Not stream Is Nothing) Then
                stream.Dispose()
            End If
        End Try

        Return outObj
    End Function
    ''' <summary>
    ''' Method to save the object persistently as xml file
    ''' </summary>
    ''' <param name="fileName"></param>
    ''' <returns>Success?</returns>
    ''' <remarks></remarks>
    Public Overridable Function SaveToFile(ByVal fileName As String, ByRef exception As Exception) As Boolean

        exception = Nothing
        Try
            SaveToFile(fileName)
            Return True
        Catch ex As Exception
            exception = ex
            Return False
        End Try

    End Function
    Public Overridable Sub SaveToFile(ByVal fileName As String)

        Dim streamWriter As System.IO.StreamWriter = Nothing

        Try
            ' Serialization runs before the file is opened, so a failure here leaves an existing
            ' file untouched.
            Dim xml As String = Serialize()
            Dim file As System.IO.FileInfo = New System.IO.FileInfo(fileName)
            ' Creates or truncates the file and writes UTF-8 text, followed by a line terminator
            ' from WriteLine.
            streamWriter = file.CreateText()
            streamWriter.WriteLine(xml)
            streamWriter.Close()
        Finally
            ' Matters only if WriteLine throws before Close.
            If Not streamWriter Is Nothing Then streamWriter.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Function to load an object from xml file
    ''' </summary>
    ''' <param name="fileName"></param>
    ''' <param name="obj"></param>
    ''' <returns>Success?</returns>
    ''' <remarks></remarks>
    Public Shared Function LoadFromFile(ByVal fileName As String, ByRef obj As ECTGeometryShape, ByRef exception As Exception) As Boolean

        exception = Nothing
        ' On failure obj is Nothing and exception holds the error from opening, reading or
        ' parsing.
        obj = Nothing
        Try
            obj = LoadFromFile(fileName)
            Return True
        Catch ex As Exception
            exception = ex
            Return False
        End Try

    End Function
    Public Shared Function LoadFromFile(ByVal fileName As String, ByRef obj As ECTGeometryShape) As Boolean

        Return LoadFromFile(fileName, obj, Nothing)

    End Function
    Public Shared Function LoadFromFile(ByVal fileName As String) As ECTGeometryShape

        Dim fs As System.IO.FileStream = Nothing
        Dim outObj As ECTGeometryShape
        Dim sr As System.IO.StreamReader = Nothing

        Try
            ' Throws if the file is missing; read access alone suffices.
            fs = New System.IO.FileStream(fileName, System.IO.FileMode.Open, System.IO.FileAccess.Read)
            sr = New System.IO.StreamReader(fs)
            Dim xml As String = sr.ReadToEnd()
            ' The file is closed before parsing, so it is not held open during deserialization.
            sr.Close()
            fs.Close()
            outObj = Deserialize(xml)
        Finally
            If (Not fs Is Nothing) Then
                fs.Dispose()
            End If
            If (Not sr Is Nothing) Then
                sr.Dispose()
            End If
        End Try

        Return outObj
    End Function

    ''' <summary>
    ''' Method for cloning the current object
    ''' </summary>
    ''' <returns>Cloned object</returns>
    ''' <remarks></remarks>
    Public Overridable Function Clone() As ECTGeometryShape
        ' Every field is a string, a number or an enum value, and strings are immutable, so this
        ' shallow copy cannot be changed through the original.
        Return CType(Me.MemberwiseClone(), ECTGeometryShape)
    End Function

#End Region

End Class
