' Carries one record of IDs, a count, requirement values, shadow settings and generic parameters
' as a COM-visible class that can be written to and read from XML. Serialize turns the instance
' into an XML string through one cached XmlSerializer, and Deserialize reverses it. SaveToFile and
' LoadFromFile add whole-file writing and reading around those two. The Boolean overloads wrap the
' throwing ones and report failure through a ByRef exception instead of raising it. WindowDoor and
' PrintWindowDoor live only in memory and are dropped on every round trip through XML.
Imports System.IO
Imports System.Xml.Serialization
Imports System.Xml.Schema

<ComClass(ECTGeometryAreaWindowDoor.ClassId, ECTGeometryAreaWindowDoor.InterfaceId, ECTGeometryAreaWindowDoor.EventsId)>
<Serializable()>
Public Class ECTGeometryAreaWindowDoor

    ''' <summary>
    ''' Starts as an empty string rather than Nothing, so a fresh instance still writes an element
    ''' for it. Only this string is stored in the XML, never the WindowDoor object.
    ''' </summary>
    Private eCTWindowDoorUniqueIDField As String = ""
    Private countField As Single
    Private genericParametersField() As ECTGeometryGenericParameter
    Private uniqueIDField As String = ""
    Private u_AnforderungField As Single
    Private u_erfuelltField As Boolean
    Private shadowSettingsField As ECTShadowSetting
    Private u_Anforderung_TypField As Integer
    ''' <summary>
    ''' One serializer is shared by all instances of this class and built on first use by
    ''' Serializer, because constructing an XmlSerializer is costly.
    ''' </summary>
    Private Shared sSerializer As XmlSerializer
    ''' <summary>
    ''' This field exists only at runtime, so it is Nothing after Deserialize or LoadFromFile.
    ''' </summary>
    Private mVarWindowDoor As ECTWindowDoor
    Private mVarPrintWindowDoor As Boolean

#Region "COM GUIDs"
    Public Const ClassId As String = "EC974772-9D69-48CB-A9E7-32BF29B5AA94"
    Public Const InterfaceId As String = "CD2CE126-5C90-4615-8A08-FA565312CFB0"
    Public Const EventsId As String = "A692AC56-0E5A-4608-A8AF-AB8D36118638"
#End Region

    Public Property ECTWindowDoorUniqueID() As String
        Get
            Return Me.eCTWindowDoorUniqueIDField
        End Get
        Set(value As String)
            Me.eCTWindowDoorUniqueIDField = value
        End Set
    End Property

    Public Property Count() As Single
        Get
            Return Me.countField
        End Get
        Set(value As Single)
            Me.countField = value
        End Set
    End Property

    ''' <summary>
    ''' Written as a GenericParameters wrapper with one unqualified Item child per entry. Because
    ''' IsNullable is False, a Nothing entry is left out rather than written as nil.
    ''' </summary>
    <XmlArrayItem("Item", Form:=XmlSchemaForm.Unqualified, IsNullable:=False)>
    <XmlArray(Form:=XmlSchemaForm.Unqualified)>
    Public Property GenericParameters() As ECTGeometryGenericParameter()
        Get
            Return Me.genericParametersField
        End Get
        Set(value As ECTGeometryGenericParameter())
            Me.genericParametersField = value
        End Set
    End Property

    Public Property UniqueID() As String
        Get
            Return Me.uniqueIDField
        End Get
        Set(value As String)
            Me.uniqueIDField = value
        End Set
    End Property

    Public Property U_Anforderung() As Single
        Get
            Return Me.u_AnforderungField
        End Get
        Set(value As Single)
            Me.u_AnforderungField = value
        End Set
    End Property

    Public Property U_erfuellt() As Boolean
        Get
            Return Me.u_erfuelltField
        End Get
        Set(value As Boolean)
            Me.u_erfuelltField = value
        End Set
    End Property

    Public Property ShadowSettings() As ECTShadowSetting
        Get
            Return Me.shadowSettingsField
        End Get
        Set(value As ECTShadowSetting)
            Me.shadowSettingsField = value
        End Set
    End Property

    Public Property U_Anforderung_Typ() As Integer
        Get
            Return Me.u_Anforderung_TypField
        End Get
        Set(value As Integer)
            Me.u_Anforderung_TypField = value
        End Set
    End Property

    Private Shared ReadOnly Property Serializer() As XmlSerializer
        Get
            If (sSerializer Is Nothing) Then
                sSerializer = New XmlSerializer(GetType(ECTGeometryAreaWindowDoor))
            End If
            Return sSerializer
        End Get
    End Property

#Region "Serialize and Deserialize"

    ''' <summary>
    ''' Serializes this instance of the <see cref="ECTGeometryAreaWindowDoor" /> class.
    ''' </summary>
    ''' <returns>A serialized string</returns>
    Public Overridable Function Serialize() As String

        Dim xmlSerializer As XmlSerializer = Serializer
        Dim reader As StreamReader = Nothing
        Dim stream As MemoryStream = Nothing

        Try
            stream = New MemoryStream()
            xmlSerializer.Serialize(stream, Me)
            ' Serialize leaves the position at the end of the stream; without this rewind,
            ' ReadToEnd would return an empty string.
            stream.Seek(0, SeekOrigin.Begin)
            reader = New StreamReader(stream)
            Serialize = reader.ReadToEnd()
        Finally
            If Not reader Is Nothing Then reader.Dispose()
            If Not stream Is Nothing Then stream.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Deserializes a <see cref="ECTGeometryAreaWindowDoor" /> from a string.
    ''' </summary>
    ''' <returns>A <see cref="ECTGeometryAreaWindowDoor" /></returns>
    Public Shared Function Deserialize(ByVal xml As String, ByRef obj As ECTGeometryAreaWindowDoor, ByRef exception As Exception) As Boolean
        ' Both outputs are cleared first, so malformed XML gives False with obj Nothing and
        ' exception holding the cause.
        exception = Nothing
        obj = Nothing
        Try
            obj = Deserialize(xml)
            Return True
        Catch ex As Exception
            exception = ex
            Return False
        End Try
    End Function

    Public Shared Function Deserialize(ByVal xml As String, ByRef obj As ECTGeometryAreaWindowDoor) As Boolean
        ' Passing Nothing to the ByRef exception makes VB use a temporary, so the error is caught
        ' and discarded and only False reaches the caller.
        Return Deserialize(xml, obj, Nothing)
    End Function


    Public Shared Function Deserialize(ByVal xml As String) As ECTGeometryAreaWindowDoor

        Dim xmlSerializer As XmlSerializer = Serializer
        Dim reader As StringReader = Nothing

        Try
            reader = New StringReader(xml)
            Deserialize = CType(xmlSerializer.Deserialize(System.Xml.XmlReader.Create(reader)), ECTGeometryAreaWindowDoor)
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

            ' The XML is built before the file is opened, so a serialization error leaves any
            ' existing file untouched. CreateText then creates the file or overwrites it.
            Dim xml As String = Serialize()
            Dim info As FileInfo
            info = New FileInfo(fileName)
            writer = info.CreateText()
            writer.WriteLine(xml)
            writer.Close()
        Finally
            If Not writer Is Nothing Then writer.Dispose()
        End Try

    End Sub


    Public Shared Function LoadFromFile(ByVal fileName As String, ByRef obj As ECTGeometryAreaWindowDoor, ByRef exception As Exception) As Boolean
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

    Public Shared Function LoadFromFile(ByVal fileName As String, ByRef obj As ECTGeometryAreaWindowDoor) As Boolean
        Return LoadFromFile(fileName, obj, Nothing)
    End Function

    Public Shared Function LoadFromFile(ByVal fileName As String) As ECTGeometryAreaWindowDoor

        Dim file As FileStream = Nothing
        Dim sr As StreamReader = Nothing

        Try
            ' FileMode.Open requires the file to exist; a missing file throws here and reaches
            ' callers of the Boolean overloads as their exception.
            file = New FileStream(fileName, FileMode.Open, FileAccess.Read)
            sr = New StreamReader(file)
            Dim xmlString As String = sr.ReadToEnd()
            ' The whole text is read and the file closed before parsing, so the handle is released
            ' even when Deserialize throws.
            sr.Close()
            file.Close()

            Return Deserialize(xmlString)
        Finally
            If Not file Is Nothing Then file.Dispose()
            If Not sr Is Nothing Then sr.Dispose()
        End Try

    End Function

#End Region

    Public Overridable Function Clone() As ECTGeometryAreaWindowDoor
        ' MemberwiseClone is shallow: the copy shares the GenericParameters array, the
        ' ShadowSettings object and the WindowDoor reference with the original. Changing one of
        ' those objects therefore shows in both.
        Return DirectCast(Me.MemberwiseClone, ECTGeometryAreaWindowDoor)
    End Function

#Region "Properties"
    ''' <summary>
    ''' XmlIgnore keeps this out of the XML.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()>
    Public Property WindowDoor As ECTWindowDoor
        Get
            WindowDoor = mVarWindowDoor
        End Get
        Set(value As ECTWindowDoor)
            mVarWindowDoor = value
        End Set
    End Property

    ''' <summary>
    ''' Also excluded from XML, so it reads False after every load.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()>
    Public Property PrintWindowDoor As Boolean
        Get
            PrintWindowDoor = mVarPrintWindowDoor
        End Get
        Set(value As Boolean)
            mVarPrintWindowDoor = value
        End Set
    End Property
#End Region

#Region "Delegate Members Layer"
    Public Sub AddGenericParameter(ByVal pECTGenericGeometryParameter As ECTGeometryGenericParameter)
        ' Passes the GenericParameters property, not its backing field, together with the new
        ' parameter to the shared helper in BelriVanM.
        Call BelriVanM.AddGenericParameterGeneric(Me.GenericParameters, pECTGenericGeometryParameter)
    End Sub
#End Region

End Class
