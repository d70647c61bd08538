' Defines two COM-visible, XML-serializable classes: a container that holds an array of
' construction records, and the record itself, which carries a type, identifiers, timestamps,
' add-on data and two flags. Both classes repeat one persistence pattern. Each has a lazily
' created XmlSerializer, string Serialize and Deserialize, and file save and load built on those
' two, with throwing overloads and Boolean overloads that hand back the exception. Loading runs
' from file text through Deserialize into the parameterless constructor, so any element missing
' from the XML keeps the constructor's default. The record also stacks its layers into a WPF
' Model3DGroup, fills its RS_i and RS_e values from its construction type, and builds a default
' name from the type, thickness and u value.
Option Explicit On

Imports System.Xml.Serialization
Imports System.IO
Imports System.Runtime.InteropServices

''' <summary>
''' Container whose only data is the Item array; its XML root holds the serialized records one after
''' another.
''' </summary>
<ComClass(ECTConstructions.ClassId, ECTConstructions.InterfaceId, ECTConstructions.EventsId)> _
<System.Serializable()> _
Public Class ECTConstructions

    ''' <summary>
    ''' These three constants are the COM identities that the ComClass attribute gives the class,
    ''' its interface and its events; changing any of them breaks clients registered against the old
    ''' values.
    ''' </summary>
    Public Const ClassId As String = "D610B2A3-6227-4A09-9A9D-16BF5AEAA298"
    Public Const InterfaceId As String = "F64BA9FD-A4E8-49F5-A09F-CD2EF88AEB8A"
    Public Const EventsId As String = "82AC7A73-3CF2-4B07-8200-B719BEFE820F"

    ''' <summary>
    ''' Stays Nothing until assigned, since the constructor does not create an array, so callers
    ''' must check it before indexing.
    ''' </summary>
    Private itemField As ECTConstruction()

    Public Sub New()

    End Sub


#Region "Serialization"
    ''' <summary>
    ''' One serializer for the type, shared by every instance and created on first use through the
    ''' Serializer property.
    ''' </summary>
    Private Shared sSerializer As XmlSerializer

    Public Property Item() As ECTConstruction()
        Get
            Return itemField
        End Get
        Set(ByVal value As ECTConstruction())
            itemField = value
        End Set
    End Property

    Private Shared ReadOnly Property Serializer() As XmlSerializer
        Get
            ' Building an XmlSerializer is costly, so it is made once here and the same instance
            ' is returned on every later call.
            If sSerializer Is Nothing Then
                sSerializer = New XmlSerializer(GetType(ECTConstructions))
            End If
            Return sSerializer
        End Get
    End Property

    Public Overridable Function Serialize() As String
        Dim moStream As MemoryStream = Nothing
        Dim sr As StreamReader = Nothing
        Try
            ' The XML is first written to memory; the stream is then rewound to position 0 so the
            ' reader starts at the beginning rather than at the end where writing stopped.
            moStream = New MemoryStream
            Serializer.Serialize(moStream, Me)
            moStream.Seek(0, SeekOrigin.Begin)
            ' StreamReader picks the text encoding from the byte order mark the serializer wrote,
            ' so the returned string is plain text without those bytes.
            sr = New StreamReader(moStream)
            Return sr.ReadToEnd
        Finally
            If Not sr Is Nothing Then
                sr.Dispose()
            End If
            If Not moStream Is Nothing Then
                moStream.Dispose()
            End If
        End Try
    End Function
    ''' <summary>
    ''' Non-throwing form: obj and exception are reset first, so on failure obj is Nothing,
    ''' exception holds the cause and the result is False.
    ''' </summary>
    Public Shared Function Deserialize(ByVal xml As String, ByRef obj As ECTConstructions, ByRef exception As System.Exception) As Boolean
        exception = Nothing
        obj = Nothing

        Try
            obj = [ECTConstructions].Deserialize(xml)
            Return True
        Catch ex As Exception
            exception = ex
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same as the three-argument form, but the exception is dropped and only the Boolean reports
    ''' failure.
    ''' </summary>
    Public Shared Function Deserialize(ByVal xml As String, ByRef obj As ECTConstructions) As Boolean
        Dim exception As System.Exception = Nothing
        Return [ECTConstructions].Deserialize(xml, obj, exception)
    End Function

    ''' <summary>
    ''' Throwing form that the other overloads rely on; malformed XML or a root element of the wrong
    ''' type raises an exception from the serializer.
    ''' </summary>
    Public Shared Function Deserialize(ByVal xml As String) As ECTConstructions
        Dim sr As StringReader = Nothing
        Try
            sr = New StringReader(xml)
            Return CType(Serializer.Deserialize(System.Xml.XmlReader.Create(sr)), ECTConstructions)
        Finally
            If Not sr Is Nothing Then
                sr.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Wraps the throwing SaveToFile so that any I/O or serialization error comes back through the
    ''' exception argument with a False result.
    ''' </summary>
    Public Overridable Function SaveToFile(ByVal fileName As String, ByRef exception As System.Exception) As Boolean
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
        Dim sw As StreamWriter = Nothing
        Try
            Dim xml As String = Me.Serialize()
            Dim info As New System.IO.FileInfo(fileName)
            ' CreateText creates the file or overwrites an existing one, and WriteLine adds a line
            ' break after the XML.
            sw = info.CreateText
            sw.WriteLine(xml)
            sw.Close()
        Finally
            If Not sw Is Nothing Then
                sw.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Non-throwing load: obj is Nothing and the exception is set whenever reading or parsing
    ''' fails.
    ''' </summary>
    Public Shared Function LoadFromFile(ByVal fileName As String, ByRef obj As ECTConstructions, ByRef exception As System.Exception) As Boolean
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

    Public Shared Function LoadFromFile(ByVal fileName As String, ByRef obj As ECTConstructions) As Boolean
        Dim exception As System.Exception = Nothing
        Return LoadFromFile(fileName, obj, exception)
    End Function

    ''' <summary>
    ''' Reads the whole file into a string and delegates to Deserialize(String), so the file must
    ''' hold exactly one serialized container.
    ''' </summary>
    Public Shared Function LoadFromFile(ByVal fileName As String) As ECTConstructions
        Dim fs As FileStream = Nothing
        Dim sr As StreamReader = Nothing
        Try
            ' FileMode.Open throws when the file does not exist rather than creating it.
            fs = New FileStream(fileName, FileMode.Open, FileAccess.Read)
            sr = New StreamReader(fs)
            Dim s As String = sr.ReadToEnd()
            sr.Close()
            fs.Close()
            Return Deserialize(s)
        Finally
            If Not fs Is Nothing Then
                fs.Dispose()
            End If
            If Not sr Is Nothing Then
                sr.Dispose()
            End If
        End Try
    End Function
#End Region ' Serialization

    ''' <summary>
    ''' Shallow copy: the clone shares the same Item array, so changing an element through one
    ''' object is visible through the other.
    ''' </summary>
    Public Overridable Function Clone() As ECTConstructions
        Return DirectCast(Me.MemberwiseClone(), ECTConstructions)
    End Function

End Class

<ComClass(ECTConstruction.ClassId, ECTConstruction.InterfaceId, ECTConstruction.EventsId)> _
<System.Serializable()> _
Partial Public Class ECTConstruction

    ''' <summary>
    ''' COM identities for the record class; as with the container, existing COM clients depend on
    ''' these exact values.
    ''' </summary>
    Public Const ClassId As String = "88500FC8-E849-4071-AA20-7B0A4D26D420"
    Public Const InterfaceId As String = "2E20BB63-B618-46F0-BA3F-5D0F9D67738F"
    Public Const EventsId As String = "FDDA2C10-2944-434D-B8D1-102B943EA02F"

    Private counstructionTypeField As ENUMConstructionType
    ''' <summary>
    ''' The string fields start as empty strings, so a new instance returns "" rather than Nothing
    ''' until a caller assigns Nothing.
    ''' </summary>
    Private constructionGroupUniqueIDField As String = ""
    Private nameField As String = ""
    Private infoField As String = ""
    Private uniqueIDField As String = ""
    Private dateChangedField As System.DateTime
    Private dateCreatedField As System.DateTime
    Private addonsField As ECTConstructionAddons
    Private oekoKZInstalledField As Boolean
    Private autoGenerateNameField As Boolean

    ''' <summary>
    ''' Runs both for new records and during XML deserialization, which then overwrites only the
    ''' properties present in the XML.
    ''' </summary>
    Public Sub New()
        Addons = New ECTConstructionAddons()
        ' Created and changed dates start from the same Now() reading, so a fresh record has
        ' identical timestamps.
        DateCreated = Now()
        DateChanged = DateCreated
        ' Each new instance receives a fresh ID here; Clone does not run this constructor, so a
        ' clone keeps the original's UniqueID.
        UniqueID = Utilities.CreateUniqueID()
    End Sub

    Public Property CounstructionType() As ENUMConstructionType
        Get
            Return counstructionTypeField
        End Get
        Set(ByVal value As ENUMConstructionType)
            counstructionTypeField = value
        End Set
    End Property

    Public Property ConstructionGroupUniqueID() As String
        Get
            Return constructionGroupUniqueIDField
        End Get
        Set(ByVal value As String)
            constructionGroupUniqueIDField = value
        End Set
    End Property

    Public Property Name() As String
        Get
            Return nameField
        End Get
        Set(ByVal value As String)
            nameField = value
        End Set
    End Property

    Public Property Info() As String
        Get
            Return infoField
        End Get
        Set(ByVal value As String)
            infoField = value
        End Set
    End Property

    Public Property UniqueID() As String
        Get
            Return uniqueIDField
        End Get
        Set(ByVal value As String)
            uniqueIDField = value
        End Set
    End Property

    Public Property DateChanged() As System.DateTime
        Get
            Return dateChangedField
        End Get
        Set(ByVal value As System.DateTime)
            dateChangedField = value
        End Set
    End Property

    Public Property DateCreated() As System.DateTime
        Get
            Return dateCreatedField
        End Get
        Set(ByVal value As System.DateTime)
            dateCreatedField = value
        End Set
    End Property

    Public Property Addons() As ECTConstructionAddons
        Get
            Return addonsField
        End Get
        Set(ByVal value As ECTConstructionAddons)
            addonsField = value
        End Set
    End Property

    Public Property OekoKZInstalled() As Boolean
        Get
            Return oekoKZInstalledField
        End Get
        Set(ByVal value As Boolean)
            oekoKZInstalledField = value
        End Set
    End Property

    Public Property AutoGenerateName() As Boolean
        Get
            Return autoGenerateNameField
        End Get
        Set(ByVal value As Boolean)
            autoGenerateNameField = value
        End Set
    End Property

#Region "Serialization"
    Private Shared sSerializer As XmlSerializer

    Private Shared ReadOnly Property Serializer() As XmlSerializer
        Get
            If sSerializer Is Nothing Then
                sSerializer = New XmlSerializer(GetType(ECTConstruction))
            End If
            Return sSerializer
        End Get
    End Property

    Public Overridable Function Serialize() As String
        Dim moStream As MemoryStream = Nothing
        Dim sr As StreamReader = Nothing
        Try
            moStream = New MemoryStream
            Serializer.Serialize(moStream, Me)
            moStream.Seek(0, SeekOrigin.Begin)
            sr = New StreamReader(moStream)
            Return sr.ReadToEnd
        Finally
            If Not sr Is Nothing Then
                sr.Dispose()
            End If
            If Not moStream Is Nothing Then
                moStream.Dispose()
            End If
        End Try
    End Function

    Public Shared Function Deserialize(ByVal xml As String, ByRef obj As ECTConstruction, ByRef exception As System.Exception) As Boolean
        exception = Nothing
        obj = Nothing

        Try
            obj = [ECTConstruction].Deserialize(xml)
            Return True
        Catch ex As Exception
            exception = ex
            Return False
        End Try
    End Function

    Public Shared Function Deserialize(ByVal xml As String, ByRef obj As ECTConstruction) As Boolean
        Dim exception As System.Exception = Nothing
        Return [ECTConstruction].Deserialize(xml, obj, exception)
    End Function

    Public Shared Function Deserialize(ByVal xml As String) As ECTConstruction
        Dim sr As StringReader = Nothing
        Try
            sr = New StringReader(xml)
            Return CType(Serializer.Deserialize(System.Xml.XmlReader.Create(sr)), ECTConstruction)
        Finally
            If Not sr Is Nothing Then
                sr.Dispose()
            End If
        End Try
    End Function

    Public Overridable Function SaveToFile(ByVal fileName As String, ByRef exception As System.Exception) As Boolean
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
        Dim sw As StreamWriter = Nothing
        Try
            Dim xml As String = Me.Serialize()
            Dim info As New System.IO.FileInfo(fileName)
            sw = info.CreateText
            sw.WriteLine(xml)
            sw.Close()
        Finally
            If Not sw Is Nothing Then
                sw.Dispose()
            End If
        End Try
    End Sub

    Public Shared Function LoadFromFile(ByVal fileName As String, ByRef obj As ECTConstruction, ByRef exception As System.Exception) As Boolean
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

    Public Shared Function LoadFromFile(ByVal fileName As String, ByRef obj As ECTConstruction) As Boolean
        Dim exception As System.Exception = Nothing
        Return LoadFromFile(fileName, obj, exception)
    End Function

    Public Shared Function LoadFromFile(ByVal fileName As String) As ECTConstruction
        Dim fs As FileStream = Nothing
        Dim sr As StreamReader = Nothing
        Try
            fs = New FileStream(fileName, FileMode.Open, FileAccess.Read)
            sr = New StreamReader(fs)
            Dim s As String = sr.ReadToEnd()
            sr.Close()
            fs.Close()
            Return Deserialize(s)
        Finally
            If Not fs Is Nothing Then
                fs.Dispose()
            End If
            If Not sr Is Nothing Then
                sr.Dispose()
            End If
        End Try
    End Function
#End Region ' Serialization

    ''' <summary>
    ''' Shallow copy that shares the same Addons object with the original, so editing layers or
    ''' physics on the clone changes the source too.
    ''' </summary>
    Public Overridable Function Clone() As ECTConstruction
        Return DirectCast(Me.MemberwiseClone(), ECTConstruction)
    End Function

    ''' <summary>
    ''' Returns a Model3DGroup with one child per drawn layer; the optional Hashtable is passed
    ''' unchanged to CreateLayerGeometryModel3D for each layer.
    ''' </summary>
    Public Function RenderPicture(ByVal pGlobals As BelriVanGlobals, ByVal pBelriVan As BelriVan, Optional ByVal pLayer_Model3DGroupMappingContainer As Hashtable = Nothing) As System.Windows.Media.Media3D.Model3D
        Dim ModelGroup As New System.Windows.Media.Media3D.Model3DGroup
        Dim layer As ECTConstructionAddonsLayer
        Dim EndIndex, StartIndex, StepValue As Integer
        Dim OffsetX, OffsetY, OffsetZ As Single
        ' Walls get the vertical texture rotation and all other types the horizontal one; IIf
        ' evaluates both arguments, which is harmless here because both are constants.
        Dim TextureRot As gGlobalTexturesC.gGlobalTextureRotENUM = IIf(IsVerticalConstruction(), gGlobalTexturesC.gGlobalTextureRotENUM.gGlobalTextureRotV, gGlobalTexturesC.gGlobalTextureRotENUM.gGlobalTextureRotH)

        OffsetX = 0
        OffsetY = 0
        OffsetZ = 0

        Dim UWertLayer As ECTConstructionAddonsLayer
        Dim LayerIndex As Integer

        ' For the UWERT input type no stored layers are drawn; a single synthetic layer is built
        ' instead, with one material on a unit square and the overall thickness.
        If Addons.InputType = ENUMConstructionInputType.UWERT Then
            UWertLayer = New ECTConstructionAddonsLayer
            UWertLayer.AddMaterial(New ECTConstructionAddonsLayersMaterial)
            ' The vertical and horizontal squares list the same four corners in opposite orders:
            ' (0,0),(0,1),(1,1),(1,0) against (0,0),(1,0),(1,1),(0,1).
            If IsVerticalConstruction() Then
                UWertLayer.Materials(0).AddPolygonPoint(New ECTPolygonPoint With {.X = 0, .Y = 0})
                UWertLayer.Materials(0).AddPolygonPoint(New ECTPolygonPoint With {.X = 0, .Y = 1})
                UWertLayer.Materials(0).AddPolygonPoint(New ECTPolygonPoint With {.X = 1, .Y = 1})
                UWertLayer.Materials(0).AddPolygonPoint(New ECTPolygonPoint With {.X = 1, .Y = 0})
            Else
                UWertLayer.Materials(0).AddPolygonPoint(New ECTPolygonPoint With {.X = 0, .Y = 0})
                UWertLayer.Materials(0).AddPolygonPoint(New ECTPolygonPoint With {.X = 1, .Y = 0})
                UWertLayer.Materials(0).AddPolygonPoint(New ECTPolygonPoint With {.X = 1, .Y = 1})
                UWertLayer.Materials(0).AddPolygonPoint(New ECTPolygonPoint With {.X = 0, .Y = 1})
            End If
            UWertLayer.Materials(0).MaterialUniqueID = "BS-QUAVOLIO-BS-Katalog 1000"
            ' The synthetic layer takes the construction's total thickness from Physics, so
            ' Addons.Physics must be set for this branch.
            UWertLayer.Thickness = Addons.Physics.thickness
            ModelGroup.Children.Add(CreateLayerGeometryModel3D(pGlobals, pBelriVan, UWertLayer, OffsetX, OffsetY, OffsetZ, TextureRot, "", pLayer_Model3DGroupMappingContainer))
        ElseIf Addons.Layers IsNot Nothing Then
            ' Walls stack layers from first to last and all other types from last to first.
            ' Example with thicknesses 0.2, 0.1 and 0.05: a wall places them at Z 0, 0.2 and 0.3
            ' by this loop's additions, while a roof places the 0.05 layer at 0, then 0.1 at 0.05,
            ' then 0.2 at 0.15.
            If IsVerticalConstruction() Then
                StartIndex = 0
                EndIndex = Addons.Layers.Length - 1
                StepValue = 1
            Else
                StartIndex = Addons.Layers.Length - 1
                EndIndex = 0
                StepValue = -1
            End If

            For LayerIndex = StartIndex To EndIndex Step StepValue
                layer = Addons.Layers(LayerIndex)
                ' Layers with no materials add no model but still count toward the Z offset below,
                ' which leaves a gap of their thickness.
                If layer.Materials IsNot Nothing Then
                    ModelGroup.Children.Add(CreateLayerGeometryModel3D(pGlobals, pBelriVan, layer, OffsetX, OffsetY, OffsetZ, TextureRot, "", pLayer_Model3DGroupMappingContainer))
                End If
                OffsetZ += layer.Thickness
            Next
        End If

        ' When the input type is not UWERT and Layers is Nothing, the group comes back empty
        ' rather than Nothing.
        Return ModelGroup
    End Function

    ''' <summary>
    ''' Sets the RS_i and RS_e pair in Addons.Physics from CounstructionType; a type not listed
    ''' below leaves both existing values unchanged. Addons and Physics must not be Nothing.
    ''' </summary>
    Public Sub InitRsiRseValues()

        Select Case CounstructionType
            Case ENUMConstructionType.EXTERNAL_WALL
                Addons.Physics.RS_i = 0.13
                Addons.Physics.RS_e = 0.04
            Case ENUMConstructionType.EXTERNAL_WALL_REAR_VENTILATED
                Addons.Physics.RS_i = 0.13
                Addons.Physics.RS_e = 0.13
            Case ENUMConstructionType.EXTERNAL_WALL_TO_EARTH
                Addons.Physics.RS_i = 0.13
                Addons.Physics.RS_e = 0
            Case ENUMConstructionType.GROUND_FLOOR
                Addons.Physics.RS_i = 0.17
                Addons.Physics.RS_e = 0
            Case ENUMConstructionType.INTERMEDIATE_FLOOR_HEATFLOW_DOWNWARDS
                Addons.Physics.RS_i = 0.17
                Addons.Physics.RS_e = 0.17
            Case ENUMConstructionType.INTERMEDIATE_FLOOR_HEATFLOW_UPWARDS
                Addons.Physics.RS_i = 0.1
                Addons.Physics.RS_e = 0.1
            Case ENUMConstructionType.INTERMEDIATE_FLOOR_NO_HEATFLOW
                Addons.Physics.RS_i = 0.13
                Addons.Physics.RS_e = 0.13
            Case ENUMConstructionType.INTERNAL_WALL
                Addons.Physics.RS_i = 0.13
                Addons.Physics.RS_e = 0.13
            Case ENUMConstructionType.ROOF
                Addons.Physics.RS_i = 0.1
                Addons.Physics.RS_e = 0.04
            Case ENUMConstructionType.ROOF_REAR_VENTILATED
                Addons.Physics.RS_i = 0.1
                Addons.Physics.RS_e = 0.1
            Case ENUMConstructionType.SLAB_OVER_THOROUGHFARE
                Addons.Physics.RS_i = 0.17
                Addons.Physics.RS_e = 0.04
        End Select
    End Sub

    ''' <summary>
    ''' True only for the four wall types; floors, roofs and any other value count as horizontal,
    ''' which decides texture rotation and layer order in RenderPicture.
    ''' </summary>
    Public Function IsVerticalConstruction() As Boolean
        Select Case CounstructionType
            Case ENUMConstructionType.EXTERNAL_WALL, ENUMConstructionType.EXTERNAL_WALL_TO_EARTH, ENUMConstructionType.INTERNAL_WALL, ENUMConstructionType.EXTERNAL_WALL_REAR_VENTILATED
                Return True
            Case Else
                Return False
        End Select
    End Function

    Public Function IsRenovated() As Boolean
        ' Any input type other than these two cases, UWERT for instance, falls out of the Select
        ' and returns False, the default value of Boolean.
        Select Case Addons.InputType
            Case ENUMConstructionInputType.SCHICHTAUFBAU

                ' For layer-based input the answer depends only on whether any stored layer is
                ' marked renovated.
                Return Addons.IsAnyLayerRenovated()

            Case ENUMConstructionInputType.NOT_DEFINED
                Return Addons.RenovatedForInputTypeDirect
        End Select
    End Function

    Public Function GetConstructionTypeText() As String
        ' Delegates to the module-level text lookup, always passing False as its second argument.
        Return BelriVanM.GetConstructionTypeText(CounstructionType, False)
    End Function

    ''' <summary>
    ''' Overwrites Name unconditionally, whatever the AutoGenerateName flag holds.
    ''' </summary>
    Public Sub UpdateDefaultName(Optional ByVal pPrefix As String = "")
        Name = ReturnDefaultName(pPrefix)
    End Sub

    Public Function ReturnDefaultName(Optional ByVal pPrefix As String = "") As String
        Dim DefaultName As String

        ' In Visual Basic, Nothing compares equal to "", so a Nothing prefix also falls through to
        ' the type abbreviation.
        If pPrefix <> "" Then
            DefaultName = pPrefix
        Else
            Select Case CounstructionType
                Case ENUMConstructionType.EXTERNAL_WALL
                    DefaultName = "AW"
                Case ENUMConstructionType.EXTERNAL_WALL_REAR_VENTILATED
                    DefaultName = "AW hinterlüftet"
                Case ENUMConstructionType.EXTERNAL_WALL_TO_EARTH
                    DefaultName = "AW erdanliegend"
                Case ENUMConstructionType.INTERNAL_WALL
                    DefaultName = "IW"
                Case ENUMConstructionType.INTERMEDIATE_FLOOR_NO_HEATFLOW
                    DefaultName = "DE ohne WS"
                Case ENUMConstructionType.SLAB_OVER_THOROUGHFARE
                    DefaultName = "DE über Außenluft"
                Case ENUMConstructionType.INTERMEDIATE_FLOOR_HEATFLOW_DOWNWARDS
                    DefaultName = "DE WS nach unten"
                Case ENUMConstructionType.INTERMEDIATE_FLOOR_HEATFLOW_UPWARDS
                    DefaultName = "DE WS nach oben"
                Case ENUMConstructionType.GROUND_FLOOR
                    DefaultName = "FB"
                Case ENUMConstructionType.ROOF
                    DefaultName = "DA"
                Case ENUMConstructionType.ROOF_REAR_VENTILATED
                    DefaultName = "DA hinterlüftet"
                Case Else
                    ' An unknown type gives an empty base, so the result then begins with a space.
                    DefaultName = ""
            End Select
        End If


        ' Appends thickness and u, each rounded to two decimals with the current culture's decimal
        ' separator. Example: an external wall with thickness 0.3 and u 0.279 gives "AW 0.30m
        ' U=0.28".
        DefaultName = DefaultName & " " & Format(Addons.Physics.thickness, "0.00") & "m U=" & Format(Addons.Physics.u, "0.00")

        Return DefaultName
    End Function

End Class
