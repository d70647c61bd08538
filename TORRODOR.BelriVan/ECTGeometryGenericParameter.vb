' Holds one parameter as a pair of strings, a unique ID and a value, and converts it to and from
' XML with XmlSerializer, either as an in-memory string or through a text file. The file methods
' build on the string methods: SaveToFile calls Serialize and writes the result, and LoadFromFile
' reads the whole file and hands the text to Deserialize. Each throwing method has a Boolean
' overload that catches the exception and reports it through ByRef arguments. One XmlSerializer,
' created on first use, is shared by all instances.
Imports System
Imports System.Xml.Serialization
Imports System.IO
Imports System.Xml
Imports System.Runtime.InteropServices
<Serializable()> _
  <ComClass("3D178B03-C5A2-4F1F-B5A9-4C319AC62400", "5329FC09-6976-4D54-A952-5AFE21940E7B", "6C453972-1633-42D6-ACF1-D8E7795D2A5A")> _
  Public Class ECTGeometryGenericParameter
    ''' <summary>
    ''' Both fields start as empty strings rather than Nothing, so an unset parameter still
    ''' serializes as an empty element instead of being left out of the XML.
    ''' </summary>
    Private uniqueIDField As String = ""
    Private valueField As String = ""

    Public Property UniqueID() As String
        Get
            Return Me.uniqueIDField
        End Get
        Set(ByVal value As String)
            Me.uniqueIDField = value
        End Set
    End Property

    Public Property Value() As String
        Get
            Return Me.valueField
        End Get
        Set(ByVal value As String)
            Me.valueField = value
        End Set
    End Property
#Region "Serializing and Deserializing"

    Private Shared sSerializer As XmlSerializer
    Private Shared ReadOnly Property Serializer() As XmlSerializer
        Get

            ' Built only when first requested and then reused, because constructing an
            ' XmlSerializer for a type is costly; every Serialize and Deserialize call goes
            ' through here.
            If sSerializer Is Nothing Then
                sSerializer = New XmlSerializer(GetType(ECTGeometryGenericParameter))
            End If
            Return sSerializer
        End Get
    End Property

    ''' <summary>
    ''' These repeat the three GUIDs of the ComClass attribute in the same order: class, interface
    ''' and events.
    ''' </summary>
    Public Const ClassId As String = "3D178B03-C5A2-4F1F-B5A9-4C319AC62400"
    Public Const InterfaceId As String = "5329FC09-6976-4D54-A952-5AFE21940E7B"
    Public Const EventsId As String = "6C453972-1633-42D6-ACF1-D8E7795D2A5A"

    Public Overridable Function Serialize() As String
        Dim memstream As MemoryStream = Nothing
        Dim reader As StreamReader = Nothing
        Try
            memstream = New MemoryStream()
            Serializer.Serialize(memstream, Me)
            ' XmlSerializer leaves the position at the end of the stream; without rewinding,
            ' ReadToEnd would return an empty string.
            memstream.Seek(0, SeekOrigin.Begin)
            reader = New StreamReader(memstream)

            Return reader.ReadToEnd()
        Finally
            If Not reader Is Nothing Then
                reader.Dispose()
            End If

            If Not memstream Is Nothing Then
                memstream.Dispose()
            End If
        End Try
    End Function
    ''' <summary>
    ''' Does not throw for bad XML: obj is cleared first, so on failure the caller gets False, obj
    ''' stays Nothing and the exception is handed back.
    ''' </summary>
    Public Shared Function Deserialize(ByVal xml As String, ByRef obj As ECTGeometryGenericParameter, ByRef [exception] As Exception) As Boolean
        [exception] = Nothing
        obj = Nothing

        Try
            obj = Deserialize(xml)
            Return True
        Catch ex As Exception
            [exception] = ex
            Return False
        End Try
    End Function

    Public Shared Function Deserialize(ByVal xml As String, ByRef obj As ECTGeometryGenericParameter) As Boolean
        Dim [exception] As Exception = Nothing

        Return Deserialize(xml, obj, [exception])
    End Function

    Public Shared Function Deserialize(ByVal xml As String) As ECTGeometryGenericParameter
        Dim reader As StringReader = Nothing
        Try
            reader = New StringReader(xml)
            Return DirectCast(Serializer.Deserialize(XmlReader.Create(reader)), ECTGeometryGenericParameter)
        Finally
            If Not reader Is Nothing Then
                reader.Dispose()
            End If
        End Try

    End Function

#End Region

#Region "Loading from File / Saving to File"

    Public Overridable Function SaveToFile(ByVal fileName As String, ByRef [exception] As Exception) As Boolean
        [exception] = Nothing

        Try
            SaveToFile(fileName)
            Return True
        Catch ex As Exception
            [exception] = ex
            Return False
        End Try
    End Function

    Public Overridable Sub SaveToFile(ByVal fileName As String)
        Dim writer As StreamWriter = Nothing
        Try
            Dim xml As String = Serialize()

            ' CreateText creates the file or overwrites an existing one; WriteLine adds a line
            ' break after the XML, which the loader reads back as trailing whitespace.
            Dim file As New FileInfo(fileName)
            writer = file.CreateText()
            writer.WriteLine(xml)
            writer.Close()
        Finally
            If Not writer Is Nothing Then
                writer.Dispose()
            End If
        End Try
    End Sub

    Public Shared Function LoadFromFile(ByVal fileName As String, ByRef obj As ECTGeometryGenericParameter, ByRef [exception] As Exception) As Boolean
        [exception] = Nothing
        obj = Nothing
        Try
            obj = LoadFromFile(fileName)
            Return True
        Catch ex As Exception
            [exception] = ex
            Return False
        End Try
    End Function


    Public Shared Function LoadFromFile(ByVal fileName As String, ByRef obj As ECTGeometryGenericParameter) As Boolean
        Dim [exception] As Exception = Nothing

        Return LoadFromFile(fileName, obj, [exception])
    End Function

    ''' <summary>
    ''' Reads the entire file as text and parses it with Deserialize; FileMode.Open makes a missing
    ''' file throw rather than be created.
    ''' </summary>
    Public Shared Function LoadFromFile(ByVal fileName As String) As ECTGeometryGenericParameter
        Dim file As FileStream = Nothing
        Dim reader As StreamReader = Nothing
        Try
            file = New FileStream(fileName, FileMode.Open, FileAccess.Read)
            reader = New StreamReader(file)
            Dim result As String = reader.ReadToEnd()
            reader.Close()
            file.Close()
            Return Deserialize(result)
        Finally
            If Not file Is Nothing Then
                file.Dispose()
            End If
            If Not reader Is Nothing Then
                reader.Dispose()
            End If
        End Try
    End Function

#End Region


    ''' <summary>
    ''' MemberwiseClone copies the two string references; strings are immutable, so changing a
    ''' property on either copy does not affect the other.
    ''' </summary>
    Public Overridable Function Clone() As ECTGeometryGenericParameter
        Return DirectCast(Me.MemberwiseClone(), ECTGeometryGenericParameter)
    End Function
    ''' <summary>
    ''' XmlSerializer needs a public parameterless constructor, because it creates the object before
    ''' filling in its properties.
    ''' </summary>
    Public Sub New()
    End Sub
    Public Sub New(ByVal pUniqueID As String, ByVal pValue As String)
        Me.UniqueID = pUniqueID
        Me.Value = pValue
    End Sub
  End Class
