''' <summary>
''' Stores an acoustic value R as a Single together with a free-text R_Info, and moves both to and
''' from XML strings and files. A lazily created XmlSerializer, shared by all instances, does the
''' work. Serialize and Deserialize convert between the object and a string. SaveToFile and
''' LoadFromFile add file access on top of those two, and Boolean overloads catch exceptions and
''' hand them back to the caller.
''' </summary>
<Serializable(), _
Microsoft.VisualBasic.ComClass(ECTWindowDoorAddonsAcustic.ClassId, ECTWindowDoorAddonsAcustic.InterfaceId, _
ECTWindowDoorAddonsAcustic.EventsId)> _
Public Class ECTWindowDoorAddonsAcustic


    Public Sub New()
        MyBase.New()
        ' R_Info starts as an empty string rather than Nothing, so a new object serializes it as
        ' an empty element instead of leaving it out.
        r_InfoField = ""
    End Sub

#Region " COM GUIDs "
    Public Const ClassId As String = "5BE7C58B-B62D-4938-8A28-19FC8962899B"
    Public Const InterfaceId As String = "3866309F-F25F-46DC-8E83-8E495A06305B"
    Public Const EventsId As String = "4D5025C8-9F49-461E-9C38-8E692E261CF4"
#End Region

#Region " Variables "
    ''' <summary>
    ''' Holds R; as a Single it defaults to 0 until a value is set.
    ''' </summary>
    Private rField As Single
    Private r_InfoField As String

    Private Shared sSerializer As System.Xml.Serialization.XmlSerializer
#End Region

#Region " Properties "

    Public Property [R]() As Single
        Get
            Return Me.rField
        End Get
        Set(ByVal Value As Single)
            Me.rField = Value
        End Set
    End Property

    Public Property [R_Info]() As String
        Get
            Return Me.r_InfoField
        End Get
        Set(ByVal Value As String)
            Me.r_InfoField = Value
        End Set
    End Property


#End Region

#Region " Methods "


#Region "Serializer"

    Private Shared ReadOnly Property Serializer() As System.Xml.Serialization.XmlSerializer
        Get
            ' The null check runs on every access, but the serializer is constructed only on the
            ' first one; later calls return the same instance.
            If sSerializer Is Nothing Then
                ' If the XmlSerializer has not been created yet, do so now.
                sSerializer = New System.Xml.Serialization.XmlSerializer(GetType(ECTWindowDoorAddonsAcustic))
            End If
            Return sSerializer
            ' Return the XmlSerializer.
        End Get
    End Property

    Public Overridable Function Serialize() As String
        Dim MemStream As System.IO.MemoryStream = Nothing
        Dim OutString As String
        Dim rdr As System.IO.StreamReader = Nothing

        Try

            MemStream = New System.IO.MemoryStream

            Serializer.Serialize(MemStream, Me)
            ' Return the serialized object.
            MemStream.Seek(0, System.IO.SeekOrigin.Begin)
            ' The reader decodes the serialized bytes as UTF-8 by default and honours a byte order
            ' mark if one is present, which matches what the serializer wrote.
            rdr = New System.IO.StreamReader(MemStream)
            OutString = rdr.ReadToEnd()
            Return OutString

        Finally

            ' Dispose streams.
            If rdr IsNot Nothing Then
                ' Disposing the reader also closes the memory stream beneath it; the extra Dispose
                ' on the stream is harmless because Dispose may be called repeatedly.
                rdr.Dispose()
            End If
            If MemStream IsNot Nothing Then
                MemStream.Dispose()
            End If
        End Try
    End Function

    Public Shared Function Deserialize( _
       ByVal xml As String, _
       ByRef obj As ECTWindowDoorAddonsAcustic, _
       ByRef exception As System.Exception) _
       As Boolean

        exception = Nothing
        obj = Nothing

        Try
            ' Any failure from the throwing overload, such as malformed XML or a root element that
            ' does not match, is caught below and reported through the False return.
            obj = ECTWindowDoorAddonsAcustic.Deserialize(xml)
            Return True

        Catch ex As System.Exception

            exception = ex
            Return False

        End Try
    End Function

    Public Shared Function Deserialize( _
       ByVal xml As String, _
       ByRef obj As ECTWindowDoorAddonsAcustic) _
       As Boolean

        ' A literal Nothing passed ByRef is bound to a temporary, so this overload drops the
        ' exception and reports failure only through its Boolean result.
        Return Deserialize(xml, obj, Nothing)

    End Function

    Public Shared Function Deserialize(ByVal xml As String) As ECTWindowDoorAddonsAcustic

        Dim reader As System.IO.StringReader = Nothing

        Try
            ' Create a new stream reader to read the string.
            reader = New System.IO.StringReader(xml)

            ' Return the deserialized object.
            Return CType(Serializer.Deserialize(System.Xml.XmlReader.Create(reader)), ECTWindowDoorAddonsAcustic)

        Finally

            ' Dispose the stream.
            If reader IsNot Nothing Then
                reader.Dispose()
            End If

        End Try
    End Function

    Public Overridable Function SaveToFile( _
       ByVal fileName As String, _
       ByRef exception As System.Exception) _
       As Boolean

        ' Cleared first so that a successful save never hands back an exception from an earlier
        ' attempt.
        exception = Nothing

        Try
            SaveToFile(fileName)
            Return True

        Catch ex As System.Exception
            exception = ex
            Return False
        End Try

    End Function

    Public Overridable Sub SaveToFile(ByVal fileName As String)
        Dim writer As System.IO.StreamWriter = Nothing

        Try
            ' Serializing before the FileInfo is touched means an error in the object leaves the
            ' target file as it was; CreateText overwrites an existing file and creates a missing
            ' one.
            Dim xml As String = Serialize()
            Dim arquivo As New System.IO.FileInfo(fileName)
            writer = arquivo.CreateText
            writer.WriteLine(xml)
            writer.Close()
        Finally
            If writer IsNot Nothing Then
                writer.Dispose()
            End If
        End Try
    End Sub

    Public Shared Function LoadFromFile( _
   ByVal fileName As String, _
   ByRef obj As ECTWindowDoorAddonsAcustic, _
   ByRef exception As System.Exception) _
   As Boolean

        exception = Nothing
        obj = Nothing

        Try
            obj = ECTWindowDoorAddonsAcustic.LoadFromFile(fileName)
            Return True

        Catch ex As System.Exception

            exception = ex
            Return False

        End Try
    End Function

    Public Shared Function LoadFromFile( _
   ByVal fileName As String, _
   ByRef obj As ECTWindowDoorAddonsAcustic) _
   As Boolean

        Return LoadFromFile(fileName, obj, Nothing)

    End Function


    Public Shared Function LoadFromFile( _
    ByVal fileName As String) _
    As ECTWindowDoorAddonsAcustic

        ' Declare a new StreamReader.
        Dim filestream As System.IO.FileStream = Nothing
        Dim reader As System.IO.StreamReader = Nothing

        Try
            ' FileMode.Open requires the file to exist, so a wrong path throws
            ' FileNotFoundException here before any reader is created.
            filestream = _
                New System.IO.FileStream( _
                    fileName, System.IO.FileMode.Open, System.IO.FileAccess.Read)
            ' Create a StreamReader that wraps the FileStream.
            reader = New System.IO.StreamReader(filestream)


            ' Read the entire file into a String variable.
            Dim xmlFile As String = reader.ReadToEnd()
            reader.Close()
            filestream.Close()
            ' Deserialize the Object from the File.
            Return Deserialize(xmlFile)

        Finally

            ' Dispose the stream.
            If filestream IsNot Nothing Then
                filestream.Dispose()
            End If

            If reader IsNot Nothing Then
                reader.Dispose()
            End If

        End Try
    End Function


#End Region

#Region "Clone"

    Public Overridable Function Clone() As ECTWindowDoorAddonsAcustic
        ' A shallow copy is enough because R is a value and strings are immutable, so reassigning
        ' R_Info on the copy leaves the original unchanged.
        Return CType(Me.MemberwiseClone(), ECTWindowDoorAddonsAcustic)
    End Function

#End Region

#End Region


End Class
