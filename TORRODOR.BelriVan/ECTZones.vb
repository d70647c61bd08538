' Wraps an array of ECTZone records in a COM-visible container that can be written to and read
' from XML. Serialize and Deserialize pass through one XmlSerializer cached for this class. The
' file helpers write and read that XML as whole text, and the Boolean overloads turn exceptions
' into a False result plus a ByRef exception. Clone gives a shallow copy that shares the zone
' array.
Imports System.IO
Imports System.Xml.Serialization
Imports System.Xml.Schema

<Serializable()>
<ComClass(ECTZones.ClassId, ECTZones.InterfaceId, ECTZones.EventsId)>
Public Class ECTZones

    ''' <summary>
    ''' This stays Nothing until assigned; a Nothing array is not written to the XML and comes back
    ''' as Nothing after loading.
    ''' </summary>
    Private itemField() As ECTZone
    Private Shared sSerializer As XmlSerializer

#Region "COM GUIDs"
    Public Const ClassId As String = "C6DAD11A-CA67-4CA5-90F1-FAF016C34C99"
    Public Const InterfaceId As String = "615E9727-3381-4965-953D-BF839AA85554"
    Public Const EventsId As String = "8BD01A66-F578-403F-A59D-0325A11E13CF"
#End Region

    ''' <summary>
    ''' XmlSerializer needs a public parameterless constructor to rebuild instances, and COM
    ''' creation through ComClass uses it as well.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' With no array attributes, the XML holds an Item wrapper with one child per zone, named after
    ''' the ECTZone type.
    ''' </summary>
    Public Property Item() As ECTZone()
        Get
            Return Me.itemField
        End Get
        Set(value As ECTZone())
            Me.itemField = value
        End Set
    End Property

    Private Shared ReadOnly Property Serializer() As XmlSerializer
        Get
            If (sSerializer Is Nothing) Then
                sSerializer = New XmlSerializer(GetType(ECTZones))
            End If
            Return sSerializer
        End Get
    End Property

#Region "Serialize and Deserialize"

    ''' <summary>
    ''' Serializes this instance of the <see cref="ECTZones" /> class.
    ''' </summary>
    ''' <returns>A serialized string</returns>
    Public Overridable Function Serialize() As String

        Dim xmlSerializer As XmlSerializer = Serializer
        Dim reader As StreamReader = Nothing
        Dim stream As MemoryStream = Nothing

        Try
            stream = New MemoryStream()
            ' The whole object graph, including every zone in Item, is written by this single
            ' call.
            xmlSerializer.Serialize(stream, Me)
            stream.Seek(0, SeekOrigin.Begin)
            reader = New StreamReader(stream)
            Serialize = reader.ReadToEnd()
        Finally
            If Not reader Is Nothing Then reader.Dispose()
            If Not stream Is Nothing Then stream.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Deserializes a <see cref="ECTZones" /> from a string.
    ''' </summary>
    ''' <returns>A <see cref="ECTZones" /></returns>
    Public Shared Function Deserialize(ByVal xml As String, ByRef obj As ECTZones, ByRef exception As Exception) As Boolean
        exception = Nothing
        ' Resetting obj first means a failed parse never hands back a partly filled or earlier
        ' object.
        obj = Nothing
        Try
            obj = Deserialize(xml)
            Return True
        Catch ex As Exception
            exception = ex
            Return False
        End Try
    End Function

    Public Shared Function Deserialize(ByVal xml As String, ByRef obj As ECTZones) As Boolean
        Return Deserialize(xml, obj, Nothing)
    End Function


    Public Shared Function Deserialize(ByVal xml As String) As ECTZones

        Dim xmlSerializer As XmlSerializer = Serializer
        Dim reader As StringReader = Nothing

        Try
            reader = New StringReader(xml)
            ' Malformed XML, or a root element other than ECTZones, throws here and passes through
            ' to the caller.
            Deserialize = CType(xmlSerializer.Deserialize(System.Xml.XmlReader.Create(reader)), ECTZones)
        Finally
            If Not reader Is Nothing Then reader.Dispose()
        End Try

    End Function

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

        Dim writer As StreamWriter = Nothing

        Try

            Dim xml As String = Serialize()
            Dim info As FileInfo
            info = New FileInfo(fileName)
            ' The target file is created or overwritten only after Serialize has succeeded.
            writer = info.CreateText()
            writer.WriteLine(xml)
            writer.Close()
        Finally
            If Not writer Is Nothing Then writer.Dispose()
        End Try

    End Sub


    Public Shared Function LoadFromFile(ByVal fileName As String, ByRef obj As ECTZones, ByRef exception As Exception) As Boolean
        exception = Nothing
        obj = Nothing
        Try
            obj = LoadFromFile(fileName)
            Return True
        Catch ex As Exception
            exception = ex
            Return False
        End Try
    End Function

    Public Shared Function LoadFromFile(ByVal fileName As String, ByRef obj As ECTZones) As Boolean
        Return LoadFromFile(fileName, obj, Nothing)
    End Function

    Public Shared Function LoadFromFile(ByVal fileName As String) As ECTZones

        Dim file As FileStream = Nothing
        Dim sr As StreamReader = Nothing

        Try
            file = New FileStream(fileName, FileMode.Open, FileAccess.Read)
            sr = New StreamReader(file)
            Dim xmlString As String = sr.ReadToEnd()
            ' Both handles are closed before parsing, so a Deserialize error does not keep the
            ' file open.
            sr.Close()
            file.Close()

            Return Deserialize(xmlString)
        Finally
            If Not file Is Nothing Then file.Dispose()
            If Not sr Is Nothing Then sr.Dispose()
        End Try

    End Function

#End Region

    Public Overridable Function Clone() As ECTZones
        ' The copy points to the same Item array, so replacing an element through one is seen by
        ' the other. Assigning a new array to Item on either one does not affect the other.
        Return DirectCast(Me.MemberwiseClone, ECTZones)
    End Function

End Class
