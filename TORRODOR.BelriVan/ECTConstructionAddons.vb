' Holds a construction's add-on data: its layer array, physics and acoustic parts, input type and
' three flags. It converts that data to and from XML through one XmlSerializer that all instances
' share and that is created on first use. Serialize produces the text that SaveToFile writes, and
' LoadFromFile reads a file's text and passes it to Deserialize, so the file and string forms
' match apart from the newline SaveToFile appends. Each round trip has a core method that throws,
' plus Boolean wrappers that catch the exception and return results through ByRef arguments.
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization

<Serializable()>
<ComClass("1CBB2A5D-4D94-4F99-B998-C428C7CB2622", "62827133-0665-46DF-8F60-191FC8C6A29C", "6BABF670-D10C-48E4-BE94-72AE4FDE5289")>
Public Class ECTConstructionAddons
#Region "New"
    ''' <summary>
    ''' The XmlSerializer also runs this parameterless constructor when it rebuilds an object, so
    ''' Physics and Acustic exist even when the XML has no element for them, while Layers stays
    ''' Nothing until the XML or AddLayer supplies it.
    ''' </summary>
    Public Sub New()
        Acustic = New ECTConstructionAddonsAcustic()
        Physics = New ECTConstructionAddonsPhysics()
    End Sub
#End Region
#Region "Propertys"
    ''' <summary>
    ''' Backing field for Serializer, built once per process for this type, because building an
    ''' XmlSerializer is costly.
    ''' </summary>
    Private Shared sSerializer As XmlSerializer
    ''' <summary>
    ''' These three constants repeat the GUIDs in the ComClass attribute and must be kept equal to
    ''' them.
    ''' </summary>
    Public Const ClassId As String = "1CBB2A5D-4D94-4F99-B998-C428C7CB2622"
    Public Const InterfaceId As String = "62827133-0665-46DF-8F60-191FC8C6A29C"
    Public Const EventsId As String = "6BABF670-D10C-48E4-BE94-72AE4FDE5289"

    ''' <summary>
    ''' Written as a Layers element that wraps one unqualified Item element per layer.
    ''' </summary>
    <XmlArrayItem("Item", IsNullable:=False, Form:=Schema.XmlSchemaForm.Unqualified), XmlArray(Form:=Schema.XmlSchemaForm.Unqualified)>
    Public Property Layers As ECTConstructionAddonsLayer()
    Public Property Physics As ECTConstructionAddonsPhysics
    Public Property Acustic As ECTConstructionAddonsAcustic
    Public Property InputType As ENUMConstructionInputType
    Public Property WeaklyVentilatedAirLayerConfinementDone As Boolean
    Public Property RenovatedForInputTypeDirect As Boolean
    Public Property IsFlatRoof As Boolean

#End Region
#Region "Serialization / Deserialization"
    Private Shared ReadOnly Property Serializer() As XmlSerializer
        Get
            If sSerializer Is Nothing Then
                sSerializer = New XmlSerializer(GetType(ECTConstructionAddons))
            End If
            Return sSerializer
        End Get
    End Property

    Public Overridable Function Serialize() As String
        Dim reader As StreamReader = Nothing
        Dim strm As MemoryStream = Nothing
        Try
            strm = New MemoryStream
            ' Writing leaves the stream positioned at its end, so the Seek back to the start is
            ' needed, or ReadToEnd would return nothing.
            Serializer.Serialize(strm, Me)
            strm.Seek(0, SeekOrigin.Begin)
            reader = New StreamReader(strm)
            Return reader.ReadToEnd()
        Finally
            If Not (reader Is Nothing) Then reader.Dispose()
            If Not (strm Is Nothing) Then strm.Dispose()
        End Try
    End Function

    Public Shared Function Deserialize(ByVal xml As String, ByRef obj As ECTConstructionAddons, ByRef exception As Exception) As Boolean
        exception = Nothing
        ' obj is cleared before the attempt, so a failed parse leaves the caller holding Nothing
        ' rather than an old object.
        obj = Nothing
        Try
            obj = Deserialize(xml)
            Return True
        Catch ex As Exception
            exception = ex
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Wraps the three-argument overload and discards the exception, so a False result is the only
    ''' sign of failure.
    ''' </summary>
    Public Shared Function Deserialize(ByVal xml As String, ByRef obj As ECTConstructionAddons) As Boolean
        Dim ex As Exception = Nothing
        Return Deserialize(xml, obj, ex)
    End Function

    Public Shared Function Deserialize(ByVal xml As String) As ECTConstructionAddons
        Dim reader As StringReader = Nothing
        Try
            reader = New StringReader(xml)
            ' Malformed XML or a root element of another type throws from here; only the wrapper
            ' overloads turn that into False.
            Return CType(Serializer.Deserialize(System.Xml.XmlReader.Create(reader)), ECTConstructionAddons)
        Finally
            If Not (reader Is Nothing) Then reader.Dispose()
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
        Dim streamWriter As StreamWriter = Nothing

        Try
            Dim xmlString As String = Serialize()
            Dim fileInfo As FileInfo = New FileInfo(fileName)
            ' CreateText creates the file or overwrites an existing one, so a save always replaces
            ' the earlier contents.
            streamWriter = fileInfo.CreateText()
            streamWriter.WriteLine(xmlString)
            streamWriter.Close()
        Finally
            If Not (streamWriter Is Nothing) Then streamWriter.Dispose()
        End Try
    End Sub

    Public Shared Function LoadFromFile(ByVal fileName As String, ByRef obj As ECTConstructionAddons, ByRef exception As Exception) As Boolean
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

    Public Shared Function LoadFromFile(ByVal fileName As String, ByRef obj As ECTConstructionAddons) As Boolean
        Dim ex As Exception = Nothing
        Return LoadFromFile(fileName, obj, ex)
    End Function

    Public Shared Function LoadFromFile(ByVal fileName As String) As ECTConstructionAddons
        Dim fileStream As FileStream = Nothing
        Dim streamReader As StreamReader = Nothing

        Try
            ' FileMode.Open throws if the file does not exist, and the Boolean overloads report
            ' that as False with the exception.
            fileStream = New FileStream(fileName, FileMode.Open, FileAccess.Read)
            streamReader = New StreamReader(fileStream)
            Dim xmlString As String = streamReader.ReadToEnd()
            streamReader.Close()
            fileStream.Close()
            Return Deserialize(xmlString)
        Finally
            If Not (fileStream Is Nothing) Then fileStream.Dispose()
            If Not (streamReader Is Nothing) Then streamReader.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' MemberwiseClone is shallow, so the clone shares the Layers array, Physics and Acustic with
    ''' this instance, and changes made through one show in the other.
    ''' </summary>
    Public Overridable Function Clone() As ECTConstructionAddons
        Return MemberwiseClone()
    End Function

#End Region
#Region "eventhandling"
#End Region
#Region "methodes"
    Public Sub AddLayer(pLayer As ECTConstructionAddonsLayer)
        Dim collection As ECTConstructionAddonsLayer() = Me.Layers
        ' The array goes into a local, is handed to Tools.AddToCollection, and the local is then
        ' stored back, so any array the helper puts in its place ends up in Layers.
        Tools.AddToCollection(Of ECTConstructionAddonsLayer)(collection, pLayer)
        Me.Layers = collection
    End Sub
    ''' <summary>
    ''' Returns False when Layers is Nothing or empty. Otherwise it checks every layer, e.g.
    ''' Renovated flags False, True, False give True.
    ''' </summary>
    Public Function IsAnyLayerRenovated() As Boolean
        Dim ii As Integer
        IsAnyLayerRenovated = False
        If Not Me.Layers Is Nothing Then
            If Me.Layers.Length > 0 Then
                For ii = 0 To Me.Layers.Length - 1
                    If Me.Layers(ii).Renovated = True Then
                        IsAnyLayerRenovated = True
                    End If
                Next
            End If
        End If
    End Function
#End Region
End Class
