' Holds a list of ECTWindowDoor objects as an array and persists the whole list as one XML
' document, using the same shared-serializer scheme as ECTWindowDoor. Serialize and SaveToFile
' write the array with every element's public properties. Deserialize and LoadFromFile rebuild it,
' and the ByRef overloads turn any failure into a False result with obj set to Nothing. Clone
' copies only the array reference.
Imports System.IO
Imports System.Xml.Serialization

<System.Serializable()> <Microsoft.VisualBasic.ComClass("2E979961-B7D5-4FB2-AF1C-23A9C816CB3E", "96F34FDE-1562-405E-B4FE-40DC5F7AF33B", "B8461511-19A0-4CDF-A06F-049C07F02A7B")> Public Class ECTWindowDoors
    Public Const ClassId As String = "2E979961-B7D5-4FB2-AF1C-23A9C816CB3E"
    Public Const InterfaceId As String = "96F34FDE-1562-405E-B4FE-40DC5F7AF33B"
    Public Const EventsId As String = "B8461511-19A0-4CDF-A06F-049C07F02A7B"

    ''' <summary>
    ''' Item is Nothing on a new object, and indexing it throws until an array is assigned. The
    ''' array is exposed directly, so changing the number of entries means assigning a new array.
    ''' </summary>
    Private itemField() As ECTWindowDoor
    Public Property Item() As ECTWindowDoor()
        Get
            Return Me.itemField
        End Get
        Set(ByVal value As ECTWindowDoor())
            Me.itemField = value
        End Set
    End Property

#Region "ProtoType"
    Private Shared sSerializer As XmlSerializer
    ''' <summary>
    ''' Built on first use and reused for every list. It also writes and reads the ECTWindowDoor
    ''' elements itself, without going through that class's own serializer.
    ''' </summary>
    Private Shared ReadOnly Property Serializer() As XmlSerializer
        Get
            If sSerializer Is Nothing Then sSerializer = New XmlSerializer(GetType(ECTWindowDoors))
            Return sSerializer
        End Get
    End Property

    ''' <summary>
    ''' Rewinds the memory stream before reading the XML back as text; when Item is Nothing the
    ''' array is left out and the document is still valid.
    ''' </summary>
    Public Overridable Function Serialize() As String
        Dim reader As StreamReader = Nothing
        Dim mem As MemoryStream = Nothing
        Try
            mem = New MemoryStream()
            Serializer.Serialize(mem, Me)
            mem.Seek(0, SeekOrigin.Begin)
            reader = New StreamReader(mem)
            Return reader.ReadToEnd()
        Finally
            If reader IsNot Nothing Then reader.Dispose()
            If mem IsNot Nothing Then mem.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Resets obj and exception first, so a failed parse returns False with obj left as Nothing.
    ''' </summary>
    Public Shared Function Deserialize(ByVal xml As String, ByRef obj As ECTWindowDoors, ByRef exception As System.Exception) As Boolean
        exception = Nothing
        obj = Nothing
        Try
            obj = Deserialize(xml)
            Return True
        Catch ex As System.Exception
            exception = ex
            Return False
        End Try
    End Function
    Public Shared Function Deserialize(ByVal xml As String, ByRef obj As ECTWindowDoors) As Boolean
        Dim ignoredException As System.Exception = Nothing
        Return Deserialize(xml, obj, ignoredException)
    End Function
    Public Shared Function Deserialize(ByVal xml As String) As ECTWindowDoors
        Dim reader As StringReader = Nothing
        Try
            reader = New StringReader(xml)
            Return DirectCast(Serializer.Deserialize(System.Xml.XmlReader.Create(reader)), ECTWindowDoors)
        Finally
            If reader IsNot Nothing Then reader.Dispose()
        End Try
    End Function

    Public Overridable Function SaveToFile(ByVal fileName As String, ByRef exception As System.Exception) As Boolean
        exception = Nothing
        Try
            SaveToFile(fileName)
            Return True
        Catch ex As System.Exception
            exception = ex
            Return False
        End Try
    End Function
    ''' <summary>
    ''' The list is serialized before the file is created, so a serialization error leaves any
    ''' existing file untouched; otherwise CreateText overwrites it.
    ''' </summary>
    Public Overridable Sub SaveToFile(ByVal fileName As String)
        Dim writer As StreamWriter = Nothing
        Try
            Dim contents = Serialize()
            Dim info As FileInfo = New FileInfo(fileName)
            writer = info.CreateText()
            writer.WriteLine(contents)
            writer.Close()
        Finally
            If writer IsNot Nothing Then writer.Dispose()
        End Try
    End Sub

    Public Shared Function LoadFromFile(ByVal fileName As String, ByRef obj As ECTWindowDoors, ByRef exception As System.Exception) As Boolean
        exception = Nothing
        obj = Nothing
        Try
            obj = LoadFromFile(fileName)
            Return True
        Catch ex As System.Exception
            exception = ex
            Return False
        End Try
    End Function
    Public Shared Function LoadFromFile(ByVal fileName As String, ByRef obj As ECTWindowDoors) As Boolean
        Dim ignoredException As System.Exception = Nothing
        Return LoadFromFile(fileName, obj, ignoredException)
    End Function
    ''' <summary>
    ''' Reads the whole file and closes it before parsing; a missing file throws
    ''' FileNotFoundException, which the ByRef overloads catch.
    ''' </summary>
    Public Shared Function LoadFromFile(ByVal fileName As String) As ECTWindowDoors
        Dim stream As FileStream = Nothing
        Dim sr As StreamReader = Nothing
        Try
            stream = New FileStream(fileName, FileMode.Open, FileAccess.Read)
            sr = New StreamReader(stream)
            Dim xmlString = sr.ReadToEnd()
            sr.Close()
            stream.Close()
            Return Deserialize(xmlString)
        Finally
            If stream IsNot Nothing Then stream.Dispose()
            If sr IsNot Nothing Then sr.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Shallow copy: the clone refers to the same array, so replacing an element through either
    ''' object is seen by both, while assigning a new array to Item on one is not.
    ''' </summary>
    Public Overridable Function Clone() As ECTWindowDoors
        Return DirectCast(MemberwiseClone(), ECTWindowDoors)
    End Function
#End Region
End Class
