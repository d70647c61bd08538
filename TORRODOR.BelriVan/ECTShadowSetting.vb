' Stores shading input: an input type, three integer angles, and direct winter and summer factors,
' with defaults set in the constructor. ECTGeometryAreaWindowDoor holds one of these in its
' ShadowSettings property. XML handling follows the same path as that class: a cached
' XmlSerializer sits behind Serialize and Deserialize, the file helpers build on those two, and
' the Boolean overloads return errors through a ByRef exception. Equality is by value across all
' six properties, and the = and <> operators route through Equals. Two separately built settings
' with the same numbers therefore compare equal.
Imports System.IO
Imports System.Xml.Serialization
Imports System.Xml.Schema
Imports System.Runtime.InteropServices

<ComClass(ECTShadowSetting.ClassId, ECTShadowSetting.InterfaceId, ECTShadowSetting.EventsId)>
<Serializable()>
Public Class ECTShadowSetting

    Private inputTypeField As ENUMShadowInputType
    Private horizontalAngelField As Integer
    Private overhangAngelField As Integer
    Private sideAngelField As Integer
    Private directInput_F_s_WinterField As Single
    Private directInput_F_s_SummerField As Single
    ''' <summary>
    ''' This cache is separate from the one in ECTGeometryAreaWindowDoor; each class builds its own
    ''' serializer for its own root type on first use.
    ''' </summary>
    Private Shared sSerializer As XmlSerializer

#Region "COM GUIDs"
    Public Const ClassId As String = "61D78FA7-E64E-4296-94BD-4CD8535E9BD9"
    Public Const InterfaceId As String = "623A47A4-A437-4394-A4B5-9A02CA8A1FA8"
    Public Const EventsId As String = "914F6E37-5EDD-4850-88B6-A1515C4AA30D"
#End Region

    Public Property InputType() As ENUMShadowInputType
        Get
            Return Me.inputTypeField
        End Get
        Set(value As ENUMShadowInputType)
            Me.inputTypeField = value
        End Set
    End Property

    Public Property HorizontalAngel() As Integer
        Get
            Return Me.horizontalAngelField
        End Get
        Set(value As Integer)
            Me.horizontalAngelField = value
        End Set
    End Property

    Public Property OverhangAngel() As Integer
        Get
            Return Me.overhangAngelField
        End Get
        Set(value As Integer)
            Me.overhangAngelField = value
        End Set
    End Property

    Public Property SideAngel() As Integer
        Get
            Return Me.sideAngelField
        End Get
        Set(value As Integer)
            Me.sideAngelField = value
        End Set
    End Property

    Public Property DirectInput_F_s_Winter() As Single
        Get
            Return Me.directInput_F_s_WinterField
        End Get
        Set(value As Single)
            Me.directInput_F_s_WinterField = value
        End Set
    End Property

    Public Property DirectInput_F_s_Summer() As Single
        Get
            Return Me.directInput_F_s_SummerField
        End Get
        Set(value As Single)
            Me.directInput_F_s_SummerField = value
        End Set
    End Property

    Private Shared ReadOnly Property Serializer() As XmlSerializer
        Get
            If (sSerializer Is Nothing) Then
                sSerializer = New XmlSerializer(GetType(ECTShadowSetting))
            End If
            Return sSerializer
        End Get
    End Property

#Region "Serialize and Deserialize"

    ''' <summary>
    ''' Serializes this instance of the <see cref="ECTShadowSetting" /> class.
    ''' </summary>
    ''' <returns>A serialized string</returns>
    Public Overridable Function Serialize() As String

        Dim xmlSerializer As XmlSerializer = Serializer
        Dim reader As StreamReader = Nothing
        Dim stream As MemoryStream = Nothing

        Try
            stream = New MemoryStream()
            xmlSerializer.Serialize(stream, Me)
            ' The writer has moved the position to the end, so reading starts again from byte
            ' zero.
            stream.Seek(0, SeekOrigin.Begin)
            reader = New StreamReader(stream)
            Serialize = reader.ReadToEnd()
        Finally
            If Not reader Is Nothing Then reader.Dispose()
            If Not stream Is Nothing Then stream.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Deserializes a <see cref="ECTShadowSetting" /> from a string.
    ''' </summary>
    ''' <returns>A <see cref="ECTShadowSetting" /></returns>
    Public Shared Function Deserialize(ByVal xml As String, ByRef obj As ECTShadowSetting, ByRef exception As Exception) As Boolean
        ' Clearing both outputs before the attempt means a False return always comes with obj set
        ' to Nothing.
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

    Public Shared Function Deserialize(ByVal xml As String, ByRef obj As ECTShadowSetting) As Boolean
        ' The caught exception lands in a temporary created for the Nothing argument and is
        ' discarded, so this overload reports failure only as False.
        Return Deserialize(xml, obj, Nothing)
    End Function


    Public Shared Function Deserialize(ByVal xml As String) As ECTShadowSetting

        Dim xmlSerializer As XmlSerializer = Serializer
        Dim reader As StringReader = Nothing

        Try
            reader = New StringReader(xml)
            ' A root element that is not ECTShadowSetting, or XML that is not well formed, throws
            ' here and is not caught in this overload.
            Deserialize = CType(xmlSerializer.Deserialize(System.Xml.XmlReader.Create(reader)), ECTShadowSetting)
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
            ' An existing file at this path is overwritten, not appended to, and the text ends
            ' with a line break.
            writer = info.CreateText()
            writer.WriteLine(xml)
            writer.Close()
        Finally
            If Not writer Is Nothing Then writer.Dispose()
        End Try

    End Sub


    Public Shared Function LoadFromFile(ByVal fileName As String, ByRef obj As ECTShadowSetting, ByRef exception As Exception) As Boolean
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

    Public Shared Function LoadFromFile(ByVal fileName As String, ByRef obj As ECTShadowSetting) As Boolean
        Return LoadFromFile(fileName, obj, Nothing)
    End Function

    Public Shared Function LoadFromFile(ByVal fileName As String) As ECTShadowSetting

        Dim file As FileStream = Nothing
        Dim sr As StreamReader = Nothing

        Try
            ' A missing file or a denied read throws here, before any XML is parsed.
            file = New FileStream(fileName, FileMode.Open, FileAccess.Read)
            sr = New StreamReader(file)
            Dim xmlString As String = sr.ReadToEnd()
            sr.Close()
            file.Close()

            Return Deserialize(xmlString)
        Finally
            If Not file Is Nothing Then file.Dispose()
            If Not sr Is Nothing Then sr.Dispose()
        End Try

    End Function

#End Region

    Public Overridable Function Clone() As ECTShadowSetting
        ' Every instance field is an enum, Integer or Single, so this shallow copy shares nothing
        ' with the original and compares equal to it until either one changes.
        Return DirectCast(Me.MemberwiseClone, ECTShadowSetting)
    End Function

#Region "Constructors"
    ''' <summary>
    ''' XmlSerializer also runs this constructor when it rebuilds an instance, so these values fill
    ''' in any element missing from the XML. For example, XML without DirectInput_F_s_Winter loads
    ''' with that factor at 1 and InputType at Detailed.
    ''' </summary>
    Public Sub New()
        Me.InputType = ENUMShadowInputType.Detailed
        Me.DirectInput_F_s_Winter = 1
        Me.DirectInput_F_s_Summer = 1
        Me.HorizontalAngel = 0
        Me.SideAngel = 0
        Me.OverhangAngel = 0
    End Sub
#End Region

#Region "Shared Functions"

    ''' <summary>
    ''' Defers to Equals on the left operand, so the left operand must not be Nothing; a Nothing
    ''' right operand gives False. Two New instances give True, but setting SideAngel to 5 on one of
    ''' them gives False.
    ''' </summary>
    Public Shared Operator =(ByVal pECTShadowSetting1 As ECTShadowSetting, ByVal pECTShadowSetting2 As ECTShadowSetting) As Boolean
        If pECTShadowSetting1.Equals(pECTShadowSetting2) Then
            Return True
        Else
            Return False
        End If
    End Operator

    ''' <summary>
    ''' This is the exact negation of =, with the same requirement that the left operand is not
    ''' Nothing.
    ''' </summary>
    Public Shared Operator <>(ByVal pECTShadowSetting1 As ECTShadowSetting, ByVal pECTShadowSetting2 As ECTShadowSetting) As Boolean
        If Not pECTShadowSetting1.Equals(pECTShadowSetting2) Then
            Return True
        Else
            Return False
        End If
    End Operator


#End Region

#Region "Overrides Sub"
    ''' <summary>
    ''' Determines whether the specified <see cref="System.Object" /> is equal to this instance.
    ''' </summary>
    ''' <param name="pECTShadowSetting">The <see cref="System.Object" /> to compare with this instance.</param>
    ''' <returns><c>True</c> if the specified <see cref="System.Object" /> is equal to this
    ''' instance; otherwise, <c>False</c>.</returns>
    Public Overrides Function Equals(ByVal pECTShadowSetting As Object) As Boolean
        ' A Nothing or foreign argument returns False before the cast. TypeOf also accepts
        ' subclasses, which are then compared on these six properties only.
        If pECTShadowSetting Is Nothing Then Return False
        If TypeOf pECTShadowSetting IsNot ECTShadowSetting Then Return False
        Dim pECTShadowSetting_Type As ECTShadowSetting = CType(pECTShadowSetting, ECTShadowSetting)

        ' All six properties must match exactly, and the Single factors use plain = with no
        ' tolerance, so factors of 1 and 0.95 differ. And evaluates every comparison rather than
        ' stopping at the first mismatch; the result is the same either way.
        If Me.DirectInput_F_s_Summer = pECTShadowSetting_Type.DirectInput_F_s_Summer And Me.DirectInput_F_s_Winter = pECTShadowSetting_Type.DirectInput_F_s_Winter And _
            Me.HorizontalAngel = pECTShadowSetting_Type.HorizontalAngel And Me.InputType = pECTShadowSetting_Type.InputType And Me.OverhangAngel = pECTShadowSetting_Type.OverhangAngel And _
            Me.SideAngel = pECTShadowSetting_Type.SideAngel Then
            Return True
        Else
            Return False
        End If
    End Function
#End Region

End Class
