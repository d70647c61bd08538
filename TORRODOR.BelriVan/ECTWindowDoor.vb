' Models one window or door: its kind, identity, timestamps and an Addons object holding body
' geometry, physics and acoustic data, plus an XML round trip through a shared XmlSerializer to
' strings and files. The constructor builds the Addons sub-objects, so a new object lets the other
' methods reach Body and Physics without null checks. UpdateRectangleBody turns the body's size,
' frame width and window bar settings into a list of flat polygon materials for frame, glass and
' bars. With direct input it first derives the frame width from the glass ratio through
' CalcOuterThicknessThroughFillingPercentage. ReturnDefaultName and UpdateDefaultName build a
' short label from the type, body size and U value.
Imports System.IO
Imports System.Windows.Media.Media3D
Imports System.Xml.Serialization

<System.Serializable()> <Microsoft.VisualBasic.ComClass("C0C6EBCA-DFE0-43E3-AD22-206E39E5D32F", "608899CF-7609-482A-B0A1-EA6B25CE9567", "18860D45-7A1A-4FED-9DE7-3EA4A5A0BB6F")> Public Class ECTWindowDoor
    ''' <summary>
    ''' These constants repeat the class, interface and events GUIDs passed to the ComClass
    ''' attribute above and need to stay equal to them.
    ''' </summary>
    Public Const ClassId As String = "C0C6EBCA-DFE0-43E3-AD22-206E39E5D32F"
    Public Const InterfaceId As String = "608899CF-7609-482A-B0A1-EA6B25CE9567"
    Public Const EventsId As String = "18860D45-7A1A-4FED-9DE7-3EA4A5A0BB6F"

    Private windowDoorTypeField As ENUMWindowDoorType
    ''' <summary>
    ''' The string fields start as empty strings, so a new object returns "" rather than Nothing
    ''' from Name, Info, UniqueID and ConstructionGroupUniqueID until a caller assigns Nothing.
    ''' </summary>
    Private constructionGroupUniqueIDField As String = ""
    Private nameField As String = ""
    Private infoField As String = ""
    Private uniqueIDField As String = ""
    ''' <summary>
    ''' The constructor sets both dates to the same instant; nothing in this class updates
    ''' DateChanged after that.
    ''' </summary>
    Private dateChangedField As Date
    Private dateCreatedField As Date
    Private addonsField As ECTWindowDoorAddons
    ''' <summary>
    ''' Only stored and serialized here; UpdateDefaultName overwrites Name whether or not this flag
    ''' is set.
    ''' </summary>
    Private autoGenerateNameField As Boolean

    Public Property WindowDoorType() As ENUMWindowDoorType
        Get
            Return Me.windowDoorTypeField
        End Get
        Set(ByVal value As ENUMWindowDoorType)
            Me.windowDoorTypeField = value
        End Set
    End Property

    Public Property ConstructionGroupUniqueID() As String
        Get
            Return Me.constructionGroupUniqueIDField
        End Get
        Set(ByVal value As String)
            Me.constructionGroupUniqueIDField = value
        End Set
    End Property

    Public Property Name() As String
        Get
            Return Me.nameField
        End Get
        Set(ByVal value As String)
            Me.nameField = value
        End Set
    End Property

    Public Property Info() As String
        Get
            Return Me.infoField
        End Get
        Set(ByVal value As String)
            Me.infoField = value
        End Set
    End Property

    Public Property UniqueID() As String
        Get
            Return Me.uniqueIDField
        End Get
        Set(ByVal value As String)
            Me.uniqueIDField = value
        End Set
    End Property

    Public Property DateChanged() As Date
        Get
            Return Me.dateChangedField
        End Get
        Set(ByVal value As Date)
            Me.dateChangedField = value
        End Set
    End Property

    Public Property DateCreated() As Date
        Get
            Return Me.dateCreatedField
        End Get
        Set(ByVal value As Date)
            Me.dateCreatedField = value
        End Set
    End Property

    Public Property Addons() As ECTWindowDoorAddons
        Get
            Return Me.addonsField
        End Get
        Set(ByVal value As ECTWindowDoorAddons)
            Me.addonsField = value
        End Set
    End Property

    Public Property AutoGenerateName() As Boolean
        Get
            Return Me.autoGenerateNameField
        End Get
        Set(ByVal value As Boolean)
            Me.autoGenerateNameField = value
        End Set
    End Property

#Region "ProtoType"
    ''' <summary>
    ''' One serializer for the type, built on first access through Serializer and shared by all
    ''' instances, since constructing an XmlSerializer is expensive.
    ''' </summary>
    Private Shared sSerializer As XmlSerializer
    Private Shared ReadOnly Property Serializer() As XmlSerializer
        Get
            If sSerializer Is Nothing Then sSerializer = New XmlSerializer(GetType(ECTWindowDoor))
            Return sSerializer
        End Get
    End Property

    ''' <summary>
    ''' Serializes into a memory stream and rewinds it before reading; without the Seek the reader
    ''' would start at the end and return an empty string. Disposing the reader also disposes the
    ''' stream, so the second Dispose has nothing left to do.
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
    ''' Try-style wrapper: obj and exception are reset first, so on failure the caller gets False,
    ''' obj = Nothing and the caught exception instead of a throw.
    ''' </summary>
    Public Shared Function Deserialize(ByVal xml As String, ByRef obj As ECTWindowDoor, ByRef exception As System.Exception) As Boolean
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
    ''' <summary>
    ''' Same as the wrapper above but drops the exception, leaving only the True or False result.
    ''' </summary>
    Public Shared Function Deserialize(ByVal xml As String, ByRef obj As ECTWindowDoor) As Boolean
        Dim ignoredException As System.Exception = Nothing
        Return Deserialize(xml, obj, ignoredException)
    End Function
    ''' <summary>
    ''' Throws when the text is not well-formed XML or its root is not an ECTWindowDoor element;
    ''' XmlSerializer reports both as InvalidOperationException. XmlSerializer creates the object
    ''' through the parameterless constructor and then overwrites UniqueID, the dates and Addons
    ''' with any values present in the XML, so a loaded object keeps its stored identity.
    ''' </summary>
    Public Shared Function Deserialize(ByVal xml As String) As ECTWindowDoor
        Dim reader As System.IO.StringReader = Nothing
        Try
            reader = New System.IO.StringReader(xml)
            Return DirectCast(Serializer.Deserialize(System.Xml.XmlReader.Create(reader)), ECTWindowDoor)
        Finally
            If reader IsNot Nothing Then reader.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Wraps the throwing SaveToFile overload; any exception, including file system errors, comes
    ''' back through exception together with a False result.
    ''' </summary>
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
    ''' Serializes before opening the file, so if serialization throws, an existing file is not
    ''' touched. CreateText creates or truncates the file and writes UTF-8; WriteLine adds a line
    ''' break after the XML, which loading accepts as trailing whitespace.
    ''' </summary>
    Public Overridable Sub SaveToFile(ByVal fileName As String)
        Dim writer As StreamWriter = Nothing
        Try
            Dim contents = Serialize()
            Dim targetInfo As System.IO.FileInfo = New System.IO.FileInfo(fileName)
            writer = targetInfo.CreateText()
            writer.WriteLine(contents)
            writer.Close()
        Finally
            If writer IsNot Nothing Then writer.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors the Deserialize wrapper: obj is Nothing and the exception is returned whenever
    ''' opening, reading or parsing fails.
    ''' </summary>
    Public Shared Function LoadFromFile(ByVal fileName As String, ByRef obj As ECTWindowDoor, ByRef exception As System.Exception) As Boolean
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
    Public Shared Function LoadFromFile(ByVal fileName As String, ByRef obj As ECTWindowDoor) As Boolean
        Dim ignoredException As System.Exception = Nothing
        Return LoadFromFile(fileName, obj, ignoredException)
    End Function
    ''' <summary>
    ''' Opens the file read-only and throws FileNotFoundException when it does not exist. The whole
    ''' text is read and both streams are closed before parsing starts.
    ''' </summary>
    Public Shared Function LoadFromFile(ByVal fileName As String) As ECTWindowDoor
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
    ''' MemberwiseClone is shallow: the copy shares the same Addons object, with its Body, Physics
    ''' and Acustic parts, and carries the same UniqueID. Changing clone.Addons.Body.Width therefore
    ''' also changes the original.
    ''' </summary>
    Public Overridable Function Clone() As ECTWindowDoor
        Return DirectCast(MemberwiseClone(), ECTWindowDoor)
    End Function
#End Region

    ''' <summary>
    ''' Creates the Addons object and its Body, Physics and Acustic parts up front, because the
    ''' geometry and naming methods dereference them without null checks. DateChanged is copied from
    ''' DateCreated so both hold the identical instant. The unique ID is generated here and not in
    ''' any setter or in Clone.
    ''' </summary>
    Public Sub New()
        Me.Addons = New ECTWindowDoorAddons()
        Me.Addons.Body = New ECTWindowDoorAddonsBody()
        Me.Addons.Physics = New ECTWindowDoorAddonsPhysics()
        Me.Addons.Acustic = New ECTWindowDoorAddonsAcustic()
        Me.DateCreated = Now()
        Me.DateChanged = Me.DateCreated
        Me.UniqueID = Utilities.CreateUniqueID() 'jetzt und nur hier!!!
        Me.Addons.WindowDoorRenovationType = ENUMWindowDoorRenovationType.none
    End Sub

    ''' <summary>
    ''' Puts the body into the fixed reference size 123/100 by 148/100, that is 1.23 by 1.48 in the
    ''' units ReturnDefaultName labels "m". It also removes all window bars and turns off free glass
    ''' perimeter input. Materials keeps its old polygons until UpdateRectangleBody runs again.
    ''' </summary>
    Public Sub ConvertToReferenceWindow()
        Me.Addons.Body.IsReferenceWindow = True
        Me.Addons.Body.Width = 123.0F / 100.0F
        Me.Addons.Body.Height = 148.0F / 100.0F
        Me.Addons.Body.VerticalWindowbarCount = 0
        Me.Addons.Body.HorizontalWindowbarCount = 0
        Me.Addons.Body.Glasperimeter_FreeInput_Checked = False
    End Sub

    ''' <summary>
    ''' Rebuilds Body.Materials from scratch as flat polygons in body coordinates, with the origin
    ''' at the bottom left corner, x along Width and y along Height. The list is cleared first, so a
    ''' zero Width or Height leaves it as Nothing. Frame pieces need a frame material and a non-zero
    ''' frame width, glass needs a glass material or direct input, and bars need a bar material.
    ''' </summary>
    Public Sub UpdateRectangleBody()
        Me.Addons.Body.Materials = Nothing
        If Me.Addons.Body.Width = 0 Or Me.Addons.Body.Height = 0 Then Exit Sub

        Dim W As Single 'Materialien/Achse
        Dim L1 As Single, L2 As Single, H As Single 'Einzellichten = Länge/Fassade inkl. Rahmen
        Dim W4 As Single, H4 As Single 'Glaslichten
        Dim WR As Single, HR As Single 'Rahmenbreite

        Dim ix As Integer, iy As Integer, C As Integer
        Dim x As Single, y As Single, y0 As Single

        Dim lvarVerticalWindowbarCount As Single
        Dim lvarHorizontalWindowbarCount As Single
        Dim lvarHorizontalWindowbarWidth As Single
        Dim lvarVerticalWindowbarWidth As Single
        Dim lvarglasd As Single
        Dim lHW As Single

        Dim lRahmenTEMP As ECTWindowDoorAddonsBodyMaterial

        L1 = Me.Addons.Body.Width
        L2 = Me.Addons.Body.Height
        ' With direct input the frame width is solved from the glass ratio and the glass thickness
        ' is fixed at 0.04. This has to happen before HR is read below, or the geometry would use
        ' the stale frame width.
        If Me.Addons.Body.InputType = ENUMInputType.Direkt Then
            Me.Addons.Body.FrameWidth = CalcOuterThicknessThroughFillingPercentage(Me.Addons.Body.Height, Me.Addons.Body.Width, Me.Addons.Body.Glasratio)
            Me.Addons.Body.GlasThickness = 0.04F 'Software Festlegung
        End If

        ' HR is the visible frame width in the window plane and sets every polygon offset; WR,
        ' taken from FrameThickness, only goes into each frame piece's Thickness.
        HR = Me.Addons.Body.FrameWidth
        WR = Me.Addons.Body.FrameThickness

        lvarVerticalWindowbarCount = Me.Addons.Body.VerticalWindowbarCount
        lvarHorizontalWindowbarCount = Me.Addons.Body.HorizontalWindowbarCount
        lvarVerticalWindowbarWidth = Me.Addons.Body.VerticalWindowbarWidth
        lvarHorizontalWindowbarWidth = Me.Addons.Body.HorizontalWindowbarWidth
        lHW = Me.Addons.Body.WindowbarThickness
        lvarglasd = Me.Addons.Body.GlasThickness

        ' Worked example: Width 1.23, Height 1.48, frame width 0.10, one vertical bar 0.03 wide
        ' and no horizontal bars give W = 1.03, H = 1.28, W4 = (1.03 - 0.03) / 2 = 0.50 and H4 =
        ' 1.28. The two panes then start at x = 0.10 and x = 0.63, and the second ends at 1.13,
        ' which is Width minus the frame width.
        W = L1 - 2 * HR
        H = L2 - 2 * HR
        W4 = (W - lvarVerticalWindowbarCount * lvarVerticalWindowbarWidth) / (lvarVerticalWindowbarCount + 1) 'GlasInnenBreite
        H4 = (H - lvarHorizontalWindowbarCount * lvarHorizontalWindowbarWidth) / (lvarHorizontalWindowbarCount + 1) 'Glasinnenhöhe

        ' Each frame side is a trapezoid from the outer edge to the inner edge with 45 degree
        ' mitred corners, so the four pieces meet without overlap and together cover Width*Height
        ' minus the inner opening.
        If Me.Addons.Body.FrameMaterialUniqueID <> "" And HR <> 0 Then
            'Rahmen Unten
            lRahmenTEMP = New ECTWindowDoorAddonsBodyMaterial()
            lRahmenTEMP.Thickness = WR
            lRahmenTEMP.MaterialUniqueID = Me.Addons.Body.FrameMaterialUniqueID
            lRahmenTEMP.AddPolygonPoint(0, 0) 'unten Links
            lRahmenTEMP.AddPolygonPoint(0 + HR, 0 + HR) 'oben Links
            lRahmenTEMP.AddPolygonPoint(L1 - HR, 0 + HR) 'oben Rechts
            lRahmenTEMP.AddPolygonPoint(L1, 0) 'unten Rechts
            Me.Addons.Body.AddMaterial(lRahmenTEMP)

            'Rahmen Links
            lRahmenTEMP = New ECTWindowDoorAddonsBodyMaterial()
            lRahmenTEMP.Thickness = WR
            lRahmenTEMP.MaterialUniqueID = Me.Addons.Body.FrameMaterialUniqueID
            lRahmenTEMP.AddPolygonPoint(0 + HR, L2 - HR) 'oben Links
            lRahmenTEMP.AddPolygonPoint(0 + HR, 0 + HR) 'unten Links
            lRahmenTEMP.AddPolygonPoint(0, 0) 'unten Rechts
            lRahmenTEMP.AddPolygonPoint(0, L2) 'unten Links
            Me.Addons.Body.AddMaterial(lRahmenTEMP)


            'Rahmen Oben
            lRahmenTEMP = New ECTWindowDoorAddonsBodyMaterial()
            lRahmenTEMP.Thickness = WR
            lRahmenTEMP.MaterialUniqueID = Me.Addons.Body.FrameMaterialUniqueID
            lRahmenTEMP.AddPolygonPoint(0, L2) 'oben rechts
            lRahmenTEMP.AddPolygonPoint(0 + HR, L2 - HR) 'oben Links
            lRahmenTEMP.AddPolygonPoint(L1 - HR, L2 - HR) 'unten Links
            lRahmenTEMP.AddPolygonPoint(L1, L2) 'unten Rechts
            Me.Addons.Body.AddMaterial(lRahmenTEMP)

            'Rahmen Rechts
            lRahmenTEMP = New ECTWindowDoorAddonsBodyMaterial()
            lRahmenTEMP.Thickness = WR
            lRahmenTEMP.MaterialUniqueID = Me.Addons.Body.FrameMaterialUniqueID
            lRahmenTEMP.AddPolygonPoint(L1, L2) 'oben Links
            lRahmenTEMP.AddPolygonPoint(L1 - HR, L2 - HR) 'oben Rechts
            lRahmenTEMP.AddPolygonPoint(L1 - HR, 0 + HR) 'unten Rechts
            lRahmenTEMP.AddPolygonPoint(L1, 0)
            Me.Addons.Body.AddMaterial(lRahmenTEMP)
        End If


        ' With direct input the glass is a single polygon over the whole inside of the frame, not
        ' one polygon per pane.
        If Me.Addons.Body.InputType = ENUMInputType.Direkt Then
            lRahmenTEMP = New ECTWindowDoorAddonsBodyMaterial()
            lRahmenTEMP.Thickness = lvarglasd
            lRahmenTEMP.MaterialUniqueID = Me.Addons.Body.GlasMaterialUniqueID
            lRahmenTEMP.AddPolygonPoint(0 + HR, 0 + HR)
            lRahmenTEMP.AddPolygonPoint(0 + HR, L2 - HR) 'oben Links
            lRahmenTEMP.AddPolygonPoint(L1 - HR, L2 - HR) 'oben Rechts
            lRahmenTEMP.AddPolygonPoint(L1 - HR, 0 + HR) 'unten Rechts
            Me.Addons.Body.AddMaterial(lRahmenTEMP)
        ElseIf Me.Addons.Body.GlasMaterialUniqueID <> "" Then
            'Glas
            y = HR
            ' Panes are laid out row by row from the bottom left inner corner. After each pane x
            ' skips the pane width plus one vertical bar, and after each row y skips the pane
            ' height plus one horizontal bar.
            For iy = 1 To lvarHorizontalWindowbarCount + 1
                x = HR
                For ix = 1 To lvarVerticalWindowbarCount + 1
                    lRahmenTEMP = New ECTWindowDoorAddonsBodyMaterial()
                    lRahmenTEMP.Thickness = lvarglasd
                    lRahmenTEMP.MaterialUniqueID = Me.Addons.Body.GlasMaterialUniqueID
                    lRahmenTEMP.AddPolygonPoint(x, y) 'unten Links
                    lRahmenTEMP.AddPolygonPoint(x + W4, y) 'oben Links
                    lRahmenTEMP.AddPolygonPoint(x + W4, y + H4) 'oben Rechts
                    lRahmenTEMP.AddPolygonPoint(x, y + H4) 'unten Rechts
                    Me.Addons.Body.AddMaterial(lRahmenTEMP)
                    x += W4 + lvarVerticalWindowbarWidth
                Next
                y += H4 + lvarHorizontalWindowbarWidth
            Next
        End If

        ' Bars are added even with direct input, where the glass is a single polygon, as long as a
        ' bar material is set.
        If Me.Addons.Body.WindowbarMaterialUniqueID <> "" Then
            'Sprossen Horizontal
            x = HR
            ' Horizontal bars run the full inner width W, and each sits on top of a pane row; the
            ' first one starts at HR + H4.
            y = HR + H4
            For iy = 1 To lvarHorizontalWindowbarCount
                lRahmenTEMP = New ECTWindowDoorAddonsBodyMaterial()
                lRahmenTEMP.Thickness = lHW
                lRahmenTEMP.MaterialUniqueID = Me.Addons.Body.WindowbarMaterialUniqueID
                lRahmenTEMP.AddPolygonPoint(x, y)
                lRahmenTEMP.AddPolygonPoint(x + W, y) 'oben Links
                lRahmenTEMP.AddPolygonPoint(x + W, y + lvarHorizontalWindowbarWidth) 'oben Rechts
                lRahmenTEMP.AddPolygonPoint(x, y + lvarHorizontalWindowbarWidth) 'unten Rechts
                y += H4 + lvarHorizontalWindowbarWidth
                Me.Addons.Body.AddMaterial(lRahmenTEMP)
            Next

            'Sprossen Vertikal
            x = HR + W4
            For ix = 1 To lvarVerticalWindowbarCount
                C = lvarHorizontalWindowbarCount + 1
                y = HR
                y0 = HR + H4
                For iy = 1 To C
                    lRahmenTEMP = New ECTWindowDoorAddonsBodyMaterial()
                    lRahmenTEMP.Thickness = lHW
                    lRahmenTEMP.MaterialUniqueID = Me.Addons.Body.WindowbarMaterialUniqueID
                    lRahmenTEMP.AddPolygonPoint(x, y)
                    lRahmenTEMP.AddPolygonPoint(x + lvarVerticalWindowbarWidth, y) 'oben Links
                    lRahmenTEMP.AddPolygonPoint(x + lvarVerticalWindowbarWidth, y0) 'oben Rechts
                    lRahmenTEMP.AddPolygonPoint(x, y0) 'unten Rechts
                    y += H4 + lvarHorizontalWindowbarWidth
                    y0 = y0 + H4 + lvarHorizontalWindowbarWidth
                    Me.Addons.Body.AddMaterial(lRahmenTEMP)
                Next
                x += W4 + lvarVerticalWindowbarWidth
            Next
        End If
    End Sub

    ''' <summary>
    ''' Solves for the frame width i whose frame area equals the non-glass share of the rectangle.
    ''' The frame area L*H - (L-2i)(H-2i) = 2i(L+H) - 4i^2, set equal to A1 = L*H*(1 - glass ratio),
    ''' gives -4i^2 + 2(L+H)i - A1 = 0. Only a root with 0 &lt; i &lt;= half the shorter side is
    ''' accepted; otherwise, or when there is no real root, the result is 0. Width and height enter
    ''' symmetrically, so their order does not matter.
    ''' </summary>
    Private Function CalcOuterThicknessThroughFillingPercentage(ByVal pL As Single, ByVal pH As Single, ByVal pGlasanteil As Single) As Single 'zur TÜr und Fenster
        Dim quadA As Single, quadB As Single, quadC As Single, n As Single, ps As Single
        Dim A1 As Single, A2 As Single
        Dim Max As Single
        Dim i As Single

        'rules out areas larger that halve the area of the surounding rectangle
        'wenn größer halbe rechteckfläche dann nein?

        A1 = pL * pH * (1 - pGlasanteil)
        Max = Math.Min(pL, pH) / 2
        ' Dividing by quadA gives i^2 + n*i + ps = 0, solved with the p-q formula. Example: L =
        ' 1.23, H = 1.48 and glass ratio 0.7 give A1 = 0.546, n = -1.355, ps = 0.1365 and A2 =
        ' 0.3225. The '+' root 1.245 exceeds Max 0.615, so the '-' root 0.110 is returned.
        quadA = -(4.0#)
        quadB = 2.0# * pL + 2.0# * pH
        quadC = -A1
        If (quadA <> 0) Then
            n = quadB / quadA
            ps = quadC / quadA
            A2 = (n / 2) ^ 2 - (ps)
            If (A2 >= 0) Then
                i = ((-(n / 2)) + Math.Sqrt(A2))
                If ((i > 0) And (i <= Max)) Then
                    CalcOuterThicknessThroughFillingPercentage = i
                Else
                    i = (((-(n) / 2)) - Math.Sqrt(A2))
                    If ((i > 0) And (i <= Max)) Then
                        CalcOuterThicknessThroughFillingPercentage = i
                    Else
                        CalcOuterThicknessThroughFillingPercentage = 0
                    End If
                End If
            Else
                CalcOuterThicknessThroughFillingPercentage = 0
            End If
        Else
            CalcOuterThicknessThroughFillingPercentage = 0
        End If
    End Function

    ''' <summary>
    ''' Overwrites Name unconditionally; an empty prefix lets ReturnDefaultName choose one from the
    ''' type.
    ''' </summary>
    Public Sub UpdateDefaultName(Optional ByVal pPrefix As String = "")
        Me.Name = ReturnDefaultName(pPrefix)
    End Sub
    ''' <summary>
    ''' A non-empty prefix is used as given; otherwise a two-letter code comes from WindowDoorType.
    ''' It is followed by width/height and the U value, each with two decimals, e.g. an external
    ''' window 1.23 by 1.48 with U 1.3 gives "AF 1.23/1.48m U=1.30". An unrecognised type gives an
    ''' empty prefix, so the text starts with a space. Format follows the current culture, so the
    ''' decimal separator may be a comma.
    ''' </summary>
    Public Function ReturnDefaultName(Optional ByVal pPrefix As String = "") As String
        Dim lPrefix As String

        If pPrefix <> "" Then
            lPrefix = pPrefix
        Else
            Select Case Me.WindowDoorType
                Case ENUMWindowDoorType.EXTERNALWINDOW
                    lPrefix = "AF"
                Case ENUMWindowDoorType.EXTERNALDOOR
                    lPrefix = "AT"
                Case ENUMWindowDoorType.INTERNALWINDOW
                    lPrefix = "IF"
                Case ENUMWindowDoorType.INTERNALDOOR
                    lPrefix = "IT"
                Case Else
                    lPrefix = ""
            End Select
        End If

        Return (lPrefix & " " & Format(Me.Addons.Body.Width, "0.00") & "/" & Format(Me.Addons.Body.Height, "0.00") & "m" & " " & "U=" & Format(Me.Addons.Physics.u, "0.00"))
    End Function
    ''' <summary>
    ''' onlyInnerFillArea and complete both count as renovated. For none, and for any value not
    ''' listed, the function returns False, which is also the default of its Boolean result.
    ''' </summary>
    Public Function IsRenovated() As Boolean
        Select Case Me.Addons.WindowDoorRenovationType
            Case ENUMWindowDoorRenovationType.none
                Return False
            Case ENUMWindowDoorRenovationType.onlyInnerFillArea
                Return True
            Case ENUMWindowDoorRenovationType.complete
                Return True
        End Select
    End Function

    Public Function GetWindowDoorTypeText() As String
        Return BelriVanM.GetWindowDoorTypeText(Me.WindowDoorType, False)
    End Function
End Class
