''' <summary>
''' Carries physical values as Singles (u, g, ThermalBridge_Psi and u_1_23_x_1_48), a
''' ThermalBridge_FreeInput flag and three text fields, and converts them to and from XML strings
''' and files. A single XmlSerializer for this type is created on first use and shared by all
''' instances. Serialize and Deserialize do the string conversion, and SaveToFile and LoadFromFile
''' add file access around them. Every operation has a Boolean variant that catches any exception
''' and returns it through a ByRef parameter.
''' </summary>
<Serializable(), _
Microsoft.VisualBasic.ComClass(ECTWindowDoorAddonsPhysics.ClassId, ECTWindowDoorAddonsPhysics.InterfaceId, _
ECTWindowDoorAddonsPhysics.EventsId)> _
Public Class ECTWindowDoorAddonsPhysics


    Public Sub New()
        MyBase.New()
        ' The three string fields start empty rather than Nothing, so a new object serializes them
        ' as empty elements instead of omitting them.
        thermalBridge_UniqueIDField = ""
        thermalBridge_DescriptionField = ""
        u_InfoField = ""
    End Sub

#Region " COM GUIDs "
    Public Const ClassId As String = "34885B47-73D6-4D0E-AE3C-1949C1A0E947"
    Public Const InterfaceId As String = "E5AF2551-F22D-49D2-AA95-B86181913BD3"
    Public Const EventsId As String = "CF2035C0-B8BE-4819-8A9F-57F16F80EDD0"
#End Region

#Region " Variables "
    ''' <summary>
    ''' The numeric fields default to 0 and ThermalBridge_FreeInput defaults to False; each field is
    ''' reached only through its matching public property, which is also what the XML serializer
    ''' reads and writes.
    ''' </summary>
    Private uField As Single
    Private thermalBridge_PsiField As Single
    Private thermalBridge_FreeInputField As Boolean
    Private thermalBridge_UniqueIDField As String
    Private thermalBridge_DescriptionField As String
    Private u_InfoField As String
    Private gField As Single
    Private u_1_23_x_1_48Field As Single

    Private Shared sSerializer As System.Xml.Serialization.XmlSerializer
#End Region

#Region " Properties "

    Public Property [u]() As Single
        Get
            Return Me.uField
        End Get
        Set(ByVal Value As Single)
            Me.uField = Value
        End Set
    End Property

    Public Property [ThermalBridge_Psi]() As Single
        Get
            Return Me.thermalBridge_PsiField
        End Get
        Set(ByVal Value As Single)
            Me.thermalBridge_PsiField = Value
        End Set
    End Property

    Public Property [ThermalBridge_FreeInput]() As Boolean
        Get
            Return Me.thermalBridge_FreeInputField
        End Get
        Set(ByVal Value As Boolean)
            Me.thermalBridge_FreeInputField = Value
        End Set
    End Property

    Public Property [ThermalBridge_UniqueID]() As String
        Get
            Return Me.thermalBridge_UniqueIDField
        End Get
        Set(ByVal Value As String)
            Me.thermalBridge_UniqueIDField = Value
        End Set
    End Property

    Public Property [ThermalBridge_Description]() As String
        Get
            Return Me.thermalBridge_DescriptionField
        End Get
        Set(ByVal Value As String)
            Me.thermalBridge_DescriptionField = Value
        End Set
    End Property

    Public Property [u_Info]() As String
        Get
            Return Me.u_InfoField
        End Get
        Set(ByVal Value As String)
            Me.u_InfoField = Value
        End Set
    End Property


    Public Property [g]() As Single
        Get
            Return Me.gField
        End Get
        Set(ByVal Value As Single)
            Me.gField = Value
        End Set
    End Property


    Public Property [u_1_23_x_1_48]() As Single
        Get
            Return Me.u_1_23_x_1_48Field
        End Get
        Set(ByVal Value As Single)
            Me.u_1_23_x_1_48Field = Value
        End Set
    End Property

#End Region

#Region " Methods "


#Region "Serializer"

    Private Shared ReadOnly Property Serializer() As System.Xml.Serialization.XmlSerializer
        Get
            ' Lazy creation: the first access builds the serializer and every later access returns
            ' that same shared instance.
            If sSerializer Is Nothing Then
                ' If the XmlSerializer has not been created yet, do so now.
                sSerializer = New System.Xml.Serialization.XmlSerializer(GetType(ECTWindowDoorAddonsPhysics))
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

            ' Every public read/write property goes into the stream, leaving its position at the
            ' end; the rewind that follows is what lets the reader see the data at all.
            Serializer.Serialize(MemStream, Me)
            ' Return the serialized object.
            MemStream.Seek(0, System.IO.SeekOrigin.Begin)
            ' Reads the bytes back as UTF-8 text, or in the encoding given by a byte order mark if
            ' one is present.
            rdr = New System.IO.StreamReader(MemStream)
            OutString = rdr.ReadToEnd()
            Return OutString

        Finally

            ' Dispose streams.
            If rdr IsNot Nothing Then
                ' Closing the reader also closes the memory stream, so the second Dispose finds it
                ' already closed and does nothing.
                rdr.Dispose()
            End If
            If MemStream IsNot Nothing Then
                MemStream.Dispose()
            End If
        End Try
    End Function

    Public Shared Function Deserialize( _
       ByVal xml As String, _
       ByRef obj As ECTWindowDoorAddonsPhysics, _
       ByRef exception As System.Exception) _
       As Boolean

        ' Clearing both out values first guarantees that on failure obj is Nothing and exception
        ' holds the cause, and that on success exception is Nothing.
        exception = Nothing
        obj = Nothing

        Try
            obj = ECTWindowDoorAddonsPhysics.Deserialize(xml)
            Return True

        Catch ex As System.Exception

            exception = ex
            Return False

        End Try
    End Function

    Public Shared Function Deserialize( _
       ByVal xml As String, _
       ByRef obj As ECTWindowDoorAddonsPhysics) _
       As Boolean

        ' The temporary created for the literal Nothing swallows the exception, so callers of this
        ' overload learn only whether the call succeeded.
        Return Deserialize(xml, obj, Nothing)

    End Function

    ''' <summary>
    ''' The StringReader constructor throws on a null string, and the serializer throws on malformed
    ''' XML or an unexpected root element; the caller receives these as exceptions.
    ''' </summary>
    Public Shared Function Deserialize(ByVal xml As String) As ECTWindowDoorAddonsPhysics

        Dim reader As System.IO.StringReader = Nothing

        Try
            ' Create a new stream reader to read the string.
            reader = New System.IO.StringReader(xml)

            ' Return the deserialized object.
            Return CType(Serializer.Deserialize(System.Xml.XmlReader.Create(reader)), ECTWindowDoorAddonsPhysics)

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

        ' Cleared at the start so a True result always comes with a Nothing exception.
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
            ' Serialization happens before the file is created, so an error in it leaves any
            ' existing file intact; CreateText then replaces the file's contents with the UTF-8
            ' text.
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
   ByRef obj As ECTWindowDoorAddonsPhysics, _
   ByRef exception As System.Exception) _
   As Boolean

        exception = Nothing
        obj = Nothing

        Try
            obj = ECTWindowDoorAddonsPhysics.LoadFromFile(fileName)
            Return True

        Catch ex As System.Exception

            exception = ex
            Return False

        End Try
    End Function

    Public Shared Function LoadFromFile( _
   ByVal fileName As String, _
   ByRef obj As ECTWindowDoorAddonsPhysics) _
   As Boolean

        Return LoadFromFile(fileName, obj, Nothing)

    End Function


    Public Shared Function LoadFromFile( _
    ByVal fileName As String) _
    As ECTWindowDoorAddonsPhysics

        ' Declare a new StreamReader.
        Dim filestream As System.IO.FileStream = Nothing
        Dim reader As System.IO.StreamReader = Nothing

        Try
            ' FileMode.Open fails for a path that does not exist rather than creating an empty
            ' file.
            filestream = _
                New System.IO.FileStream( _
                    fileName, System.IO.FileMode.Open, System.IO.FileAccess.Read)
            ' Create a StreamReader that wraps the FileStream.
            reader = New System.IO.StreamReader(filestream)


            ' Read the entire file into a String variable.
            Dim xmlFile As String = reader.ReadToEnd()
            ' Closing here releases the file before parsing starts; the Dispose calls in Finally
            ' still run when reading throws, so the handle is released on that path too.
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

    Public Overridable Function Clone() As ECTWindowDoorAddonsPhysics
        ' Every field is a value type or an immutable string, so this shallow copy behaves as an
        ' independent copy of the object.
        Return CType(Me.MemberwiseClone(), ECTWindowDoorAddonsPhysics)
    End Function

#End Region

#End Region


End Class
