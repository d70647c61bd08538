' Holds one two-dimensional point as two Single coordinates and converts it to and from XML text
' or an XML file. Every conversion goes through a single XmlSerializer for this type, created on
' first use and shared by all instances. Serialize turns the public X and Y properties into a
' string and Deserialize parses one back. SaveToFile and LoadFromFile wrap those two with file
' reading and writing. Each operation also has an overload that catches any exception and returns
' a Boolean instead of throwing.
Option Strict On
<Serializable(), _
Microsoft.VisualBasic.ComClass(ECTPolygonPoint.ClassId, ECTPolygonPoint.InterfaceId, _
ECTPolygonPoint.EventsId)> _
Public Class ECTPolygonPoint

    Public Sub New()
        MyBase.New()
    End Sub

#Region " COM GUIDs "
    ''' <summary>
    ''' The ComClass attribute reads these three constants as the COM class, interface and events
    ''' identifiers, so changing any of them breaks COM clients that were registered against the old
    ''' values.
    ''' </summary>
    Public Const ClassId As String = "3DC41655-6005-4A07-8DC2-85A1033DB78C"
    Public Const InterfaceId As String = "B61E4F1F-84B5-42D4-B791-F58BA073251F"
    Public Const EventsId As String = "EBC05B21-4EB5-4F26-9CF4-9218082FAE30"
#End Region

#Region " MemberVariables "

    Private xField As Single
    Private yField As Single
    ''' <summary>
    ''' Shared across instances because building an XmlSerializer for a type is costly; the methods
    ''' below reach it only through the Serializer property, which creates it once and then keeps
    ''' returning it.
    ''' </summary>
    Private Shared sSerializer As System.Xml.Serialization.XmlSerializer

#End Region

#Region " Properties "
    Public Property [X]() As Single
        Get
            Return Me.xField
        End Get
        Set(ByVal Value As Single)
            Me.xField = Value
        End Set
    End Property

    Public Property [Y]() As Single
        Get
            Return Me.yField
        End Get
        Set(ByVal Value As Single)
            Me.yField = Value
        End Set
    End Property


#End Region

#Region " Methods "


#Region "Serializer"

    Private Shared ReadOnly Property Serializer() As System.Xml.Serialization.XmlSerializer
        Get
            If sSerializer Is Nothing Then
                ' If the XmlSerializer has not been created yet, do so now.
                sSerializer = New System.Xml.Serialization.XmlSerializer(GetType(ECTPolygonPoint))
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

            ' Writing leaves the memory stream positioned at its end, so the rewind that follows
            ' is required; without it ReadToEnd would start past the data and return an empty
            ' string.
            Serializer.Serialize(MemStream, Me)
            ' Return the serialized object.
            MemStream.Seek(0, System.IO.SeekOrigin.Begin)
            rdr = New System.IO.StreamReader(MemStream)
            OutString = rdr.ReadToEnd()
            Return OutString

        Finally

            ' Dispose streams.
            If rdr IsNot Nothing Then
                rdr.Dispose()
            End If
            If MemStream IsNot Nothing Then
                MemStream.Dispose()
            End If
        End Try
    End Function

    Public Shared Function Deserialize( _
       ByVal xml As String, _
       ByRef obj As ECTPolygonPoint, _
       ByRef exception As System.Exception) _
       As Boolean

        ' Both out parameters are cleared first, so a caller never sees values left over from an
        ' earlier call; when parsing throws, the assignment below never runs and obj stays
        ' Nothing.
        exception = Nothing
        obj = Nothing

        Try
            obj = ECTPolygonPoint.Deserialize(xml)
            Return True

        Catch ex As System.Exception

            exception = ex
            Return False

        End Try
    End Function

    Public Shared Function Deserialize( _
       ByVal xml As String, _
       ByRef obj As ECTPolygonPoint) _
       As Boolean

        Return Deserialize(xml, obj, Nothing)

    End Function

    ''' <summary>
    ''' Throws on malformed XML, on a root element that does not match this type, and on a null
    ''' string (from the StringReader constructor); the Boolean overloads turn each of these into a
    ''' False result.
    ''' </summary>
    Public Shared Function Deserialize(ByVal xml As String) As ECTPolygonPoint

        Dim reader As System.IO.StringReader = Nothing

        Try
            ' Create a new stream reader to read the string.
            reader = New System.IO.StringReader(xml)

            ' Return the deserialized object.
            Return CType(Serializer.Deserialize(System.Xml.XmlReader.Create(reader)), ECTPolygonPoint)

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
            ' The XML string is built completely before the file is opened, so a serialization
            ' failure leaves any existing file untouched; CreateText then creates or truncates the
            ' file as UTF-8, and WriteLine adds a line break after the XML.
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
   ByRef obj As ECTPolygonPoint, _
   ByRef exception As System.Exception) _
   As Boolean

        exception = Nothing
        obj = Nothing

        Try
            obj = ECTPolygonPoint.LoadFromFile(fileName)
            Return True

        Catch ex As System.Exception

            exception = ex
            Return False

        End Try
    End Function

    Public Shared Function LoadFromFile( _
   ByVal fileName As String, _
   ByRef obj As ECTPolygonPoint) _
   As Boolean

        Return LoadFromFile(fileName, obj, Nothing)

    End Function


    Public Shared Function LoadFromFile( _
    ByVal fileName As String) _
    As ECTPolygonPoint

        ' Declare a new StreamReader.
        Dim filestream As System.IO.FileStream = Nothing
        Dim reader As System.IO.StreamReader = Nothing

        Try
            filestream = _
                New System.IO.FileStream( _
                    fileName, System.IO.FileMode.Open, System.IO.FileAccess.Read)
            ' Create a StreamReader that wraps the FileStream.
            reader = New System.IO.StreamReader(filestream)


            ' Read the entire file into a String variable.
            Dim xmlFile As String = reader.ReadToEnd()
            ' Both streams are closed before parsing, so the file is released while Deserialize
            ' runs; the Dispose calls in Finally then do nothing on the success path and only
            ' matter when reading fails.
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

    ''' <summary>
    ''' MemberwiseClone copies the two Single fields by value, so changing the copy's coordinates
    ''' never moves the original point.
    ''' </summary>
    Public Overridable Function Clone() As ECTPolygonPoint
        Return CType(Me.MemberwiseClone(), ECTPolygonPoint)
    End Function

#End Region

#End Region


End Class
