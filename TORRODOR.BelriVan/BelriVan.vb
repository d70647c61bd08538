' Holds a building model as arrays of materials, window/doors, constructions, geometries and
' zones, and moves it to and from XML text and files through one cached XmlSerializer. In the XML,
' objects refer to each other only by UniqueID strings. After loading, SetReferences turns those
' IDs back into object links and sets the print and existence flags. SetDummys then reads the
' WindowDoorsExist flags that SetReferences set and fills gaps with placeholder objects carrying
' DUMMY_UNIQUE_ID. SetPictures then gives each layer its checkbox bitmaps. The Add methods grow
' the arrays one slot at a time: materials, constructions and window/doors stay unique by
' UniqueID, with the later DateChanged winning, while geometries and zones are only appended.
Imports System.IO
Imports System.Xml
Imports System.Xml.Schema
Imports System.Xml.Serialization
Imports System.Drawing

''' <summary>
''' Serializable marks the type for runtime serialization, and ComClass exposes it to COM under the
''' three GUID constants declared further down. Those GUIDs identify the class, interface and events
''' to registered COM clients, so they need to stay the same.
''' </summary>
<Serializable(), _
 ComClass(BelriVan.ClassId, BelriVan.InterfaceId, BelriVan.EventsId)> _
Public Class BelriVan
#Region "Private Members"
    ''' <summary>
    ''' Backing arrays stay Nothing until assigned or added to. The loops in SetReferences,
    ''' SetDummys and SetPictures test for Nothing before indexing, but the Find methods do not.
    ''' </summary>
    Private eCTMaterialsField() As ECTMaterial
    Private eCTWindowDoorsField() As ECTWindowDoor
    Private eCTConstructionsField() As ECTConstruction
    Private eCTConstructionsResField() As ECTConstructionRes
    Private eCTGeometriesField() As ECTGeometry
    Private eCTZonesField() As ECTZone
    Private eCTProjectDataField As ECTProjectData
    ''' <summary>
    ''' Defaults to 0, which is SchemaVersion_36, the only member of ENUMSchemaVersion.
    ''' </summary>
    Private schemaVersionField As ENUMSchemaVersion

#End Region
#Region "Properties"
    ''' <summary>
    ''' Serialized as a wrapper element named after the property, with one unqualified Item child
    ''' per element. Because IsNullable is False, Nothing elements are not written as nil entries.
    ''' </summary>
    <XmlArrayItem("Item", Form:=XmlSchemaForm.Unqualified, IsNullable:=False), _
     XmlArray()> _
    Public Property ECTMaterials() As ECTMaterial()
        Get
            Return Me.eCTMaterialsField
        End Get
        Set(ByVal value As ECTMaterial())
            Me.eCTMaterialsField = value
        End Set
    End Property

    <XmlArrayItem("Item", Form:=XmlSchemaForm.Unqualified, IsNullable:=False), _
     XmlArray()> _
    Public Property ECTWindowDoors() As ECTWindowDoor()
        Get
            Return Me.eCTWindowDoorsField
        End Get
        Set(ByVal value As ECTWindowDoor())
            Me.eCTWindowDoorsField = value
        End Set
    End Property

    <XmlArrayItem("Item", Form:=XmlSchemaForm.Unqualified, IsNullable:=False), _
     XmlArray()> _
    Public Property ECTConstructions() As ECTConstruction()
        Get
            Return Me.eCTConstructionsField
        End Get
        Set(ByVal value As ECTConstruction())
            Me.eCTConstructionsField = value
        End Set
    End Property

    ''' <summary>
    ''' The two attributes are listed in the other order here, which does not change the XML they
    ''' produce.
    ''' </summary>
    <XmlArray(), _
     XmlArrayItem("Item", Form:=XmlSchemaForm.Unqualified, IsNullable:=False)> _
    Public Property ECTConstructionsRes() As ECTConstructionRes()
        Get
            Return Me.eCTConstructionsResField
        End Get
        Set(ByVal value As ECTConstructionRes())
            Me.eCTConstructionsResField = value
        End Set
    End Property

    ''' <summary>
    ''' Each geometry carries the areas whose construction and window/door IDs SetReferences and
    ''' SetDummys resolve into links.
    ''' </summary>
    <XmlArrayItem("Item", Form:=XmlSchemaForm.Unqualified, IsNullable:=False), _
     XmlArray()> _
    Public Property ECTGeometries() As ECTGeometry()
        Get
            Return Me.eCTGeometriesField
        End Get
        Set(ByVal value As ECTGeometry())
            Me.eCTGeometriesField = value
        End Set
    End Property

    ''' <summary>
    ''' Zones keep their geometry units as ID entries, appended by
    ''' AddAssignedECTGeometryUnitToECTZone.
    ''' </summary>
    <XmlArrayItem("Item", Form:=XmlSchemaForm.Unqualified, IsNullable:=False), _
     XmlArray()> _
    Public Property ECTZones() As ECTZone()
        Get
            Return Me.eCTZonesField
        End Get
        Set(ByVal value As ECTZone())
            Me.eCTZonesField = value
        End Set
    End Property

    ''' <summary>
    ''' Has no array attributes, so it is written as one element named after the property.
    ''' </summary>
    Public Property ECTProjectData() As ECTProjectData
        Get
            Return Me.eCTProjectDataField
        End Get
        Set(ByVal value As ECTProjectData)
            Me.eCTProjectDataField = value
        End Set
    End Property

    ''' <summary>
    ''' Written in XML as the enum member's name, not its number.
    ''' </summary>
    Public Property SchemaVersion() As ENUMSchemaVersion
        Get
            Return Me.schemaVersionField
        End Get
        Set(ByVal value As ENUMSchemaVersion)
            Me.schemaVersionField = value
        End Set
    End Property
#End Region

#Region "Constants and Class members"
    ''' <summary>
    ''' Shared ID and name for every placeholder built by SetDummys. Since AddECTMaterial and
    ''' AddECTWindowDoor dedupe by UniqueID, calling SetDummys again does not append a second dummy
    ''' material or dummy window/door.
    ''' </summary>
    Public Const DUMMY_UNIQUE_ID As String = "DUMMY_UNIQUE_ID"
    Public Const DUMMY_NAME As String = "DUMMY_NAME"
    'serialisation
    Private Shared sSerializer As XmlSerializer

    ''' <summary>
    ''' COM identities used by the ComClass attribute on the class.
    ''' </summary>
    Public Const ClassId As String = "4B30347E-F2F5-49C5-8BB6-303371FE126F"
    Public Const InterfaceId As String = "1A02411B-EEC8-4CCC-B245-71625B28901F"
    Public Const EventsId As String = "EBF3DAD8-6026-40C3-9B55-C9FFC7338D3A"
#End Region

    ''' <summary>
    ''' Setup Serializer instance
    ''' </summary>
    Private Shared ReadOnly Property Serializer() As XmlSerializer
        Get
            ' Built once and reused, because constructing an XmlSerializer for a type is costly.
            ' Every Serialize, Deserialize, SaveToFile and LoadFromFile call goes through this
            ' property.
            If (sSerializer Is Nothing) Then sSerializer = New XmlSerializer(GetType(BelriVan))
            Return sSerializer
        End Get
    End Property

    ''' <summary>
    ''' Writes the object graph into a memory stream, rewinds it and reads it back as text. Without
    ''' the Seek, the reader would start at the end and return an empty string. Only public
    ''' read/write members not marked XmlIgnore are written, so the bitmaps and the Exist flags
    ''' never reach the XML.
    ''' </summary>
    Public Overridable Function Serialize() As String
        Dim tr As StreamReader = Nothing
        Dim text As String
        'memoryStream
        Dim w As MemoryStream = Nothing
        Try
            w = New MemoryStream()
            Serializer.Serialize(w, Me)
            w.Seek(0, SeekOrigin.Begin)
            tr = New StreamReader(w)
            text = tr.ReadToEnd()
        Finally
            ' Disposing the reader also disposes the memory stream it wraps, and MemoryStream
            ' accepts the second Dispose.
            If tr IsNot Nothing Then tr.Dispose()
            If (w IsNot Nothing) Then w.Dispose()
        End Try
        Return text
    End Function

    ''' <summary>
    ''' Try-style wrapper. obj and exception are reset first, so a False result always leaves obj as
    ''' Nothing and exception holding the thrown error.
    ''' </summary>
    Public Shared Function Deserialize(ByVal xml As String, ByRef obj As BelriVan, ByRef exception As Exception) As Boolean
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

    ''' <summary>
    ''' Same as the three-argument overload, but the caught exception is discarded and only the
    ''' Boolean reports failure.
    ''' </summary>
    Public Shared Function Deserialize(ByVal xml As String, ByRef obj As BelriVan) As Boolean
        Dim exception As Exception = Nothing
        Return Deserialize(xml, obj, exception)
    End Function

    ''' <summary>
    ''' Malformed or non-matching XML makes XmlSerializer throw InvalidOperationException, which
    ''' propagates to the caller. The returned object has IDs but no object links or flags until
    ''' SetReferences runs on it.
    ''' </summary>
    Public Shared Function Deserialize(ByVal xml As String) As BelriVan
        Dim sr As StringReader = Nothing
        Try
            sr = New StringReader(xml)
            Return CType(Serializer.Deserialize(XmlReader.Create(sr)), BelriVan)
        Finally
            If sr IsNot Nothing Then sr.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Try-style wrapper around the Sub overload: True on success, False with the exception on any
    ''' failure.
    ''' </summary>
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

    ''' <summary>
    ''' Serializes before touching the file, so a serialization failure leaves an existing file
    ''' unchanged. CreateText then creates the file or truncates an existing one, and WriteLine adds
    ''' a line break after the XML.
    ''' </summary>
    Public Overridable Sub SaveToFile(ByVal fileName As String)
        Dim sw As StreamWriter = Nothing
        Try
            Dim xml As String = Serialize()
            Dim info As New FileInfo(fileName)

            sw = info.CreateText()
            sw.WriteLine(xml)
            ' Close flushes the text; the Dispose in Finally also releases the file if WriteLine
            ' throws, and Dispose after Close is harmless.
            sw.Close()
        Finally
            If sw IsNot Nothing Then sw.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Try-style wrapper with the same reset rules as the Deserialize wrapper: False means obj is
    ''' Nothing.
    ''' </summary>
    Public Shared Function LoadFromFile(ByVal fileName As String, ByRef obj As BelriVan, ByRef exception As Exception) As Boolean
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

    ''' <summary>
    ''' Discards the exception and returns only success or failure.
    ''' </summary>
    Public Shared Function LoadFromFile(ByVal fileName As String, ByRef obj As BelriVan) As Boolean
        Dim exception As Exception = Nothing
        Return LoadFromFile(fileName, obj, exception)
    End Function

    ''' <summary>
    ''' Reads the whole file into a string, then closes it before parsing, so the file is not held
    ''' open while Deserialize runs. FileMode.Open throws if the file does not exist.
    ''' </summary>
    Public Shared Function LoadFromFile(ByVal fileName As String) As BelriVan
        Dim fs As FileStream = Nothing
        Dim sr As StreamReader = Nothing
        Try
            fs = New FileStream(fileName, FileMode.Open, FileAccess.Read)
            ' StreamReader detects a byte-order mark and otherwise reads the bytes as UTF-8.
            sr = New StreamReader(fs)

            Dim xml As String = sr.ReadToEnd()
            sr.Close()
            fs.Close()

            Return Deserialize(xml)
        Finally
            If fs IsNot Nothing Then fs.Dispose()
            If sr IsNot Nothing Then sr.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' A shallow copy: the clone shares the same arrays and element objects. An Add that grows an
    ''' array assigns a new array only to the object it runs on. An Add that replaces an existing
    ''' slot writes into the shared array, so the original sees the change too.
    ''' </summary>
    Public Overridable Function Clone() As BelriVan
        Return CType(Me.MemberwiseClone(), BelriVan)
    End Function
#Region "Picture-Properties"
    ''' <summary>
    ''' Bitmaps are not serialized. They are filled by initPictures and are Nothing on a freshly
    ''' loaded object.
    ''' </summary>
    <XmlIgnore()> _
     Public Property BitmapCheckBoxChecked() As Bitmap
        Get
            Return mVarBitmapCheckBoxChecked
        End Get
        Set(ByVal value As Bitmap)
            mVarBitmapCheckBoxChecked = value
        End Set
    End Property
    <XmlIgnore()> _
    Public Property BitmapCheckBoxCheckedGrayed() As Bitmap
        Get
            Return mVarBitmapCheckBoxCheckedGrayed
        End Get
        Set(ByVal value As Bitmap)
            mVarBitmapCheckBoxCheckedGrayed = value
        End Set
    End Property
    <XmlIgnore()> _
    Public Property BitmapCheckBoxUnChecked() As Bitmap
        Get
            Return mVarBitmapCheckBoxUnChecked
        End Get
        Set(ByVal value As Bitmap)
            mVarBitmapCheckBoxUnChecked = value
        End Set
    End Property
    <XmlIgnore()> _
    Public Property BitmapCheckBoxUnCheckedGrayed() As Bitmap
        Get
            Return mVarBitmapCheckBoxUnCheckedGrayed
        End Get
        Set(ByVal value As Bitmap)
            mVarBitmapCheckBoxUnCheckedGrayed = value
        End Set
    End Property
#End Region
    ''' <summary>
    ''' Existence flags are not serialized. After loading they are False until SetReferences, or
    ''' SetDummys for constructions, recomputes them from the arrays.
    ''' </summary>
    <XmlIgnore()> _
     Public Property ECTWindowDoorsExist() As Boolean
        Get
            Return mVarECTWindowDoorsExist
        End Get
        Set(ByVal value As Boolean)
            mVarECTWindowDoorsExist = value
        End Set
    End Property
    <XmlIgnore()> _
    Public Property ECTConstructionsExist() As Boolean
        Get
            Return mVarECTConstructionsExist
        End Get
        Set(ByVal value As Boolean)
            mVarECTConstructionsExist = value
        End Set
    End Property
    <XmlIgnore()> _
    Public Property ECTMaterialsExist() As Boolean
        Get
            Return mVarECTMaterialsExist
        End Get
        Set(ByVal value As Boolean)
            mVarECTMaterialsExist = value
        End Set
    End Property
    ''' <summary>
    ''' Backing fields for the bitmap and flag properties above.
    ''' </summary>
    Private mVarBitmapCheckBoxChecked As Bitmap
    Private mVarBitmapCheckBoxCheckedGrayed As Bitmap
    Private mVarBitmapCheckBoxUnChecked As Bitmap
    Private mVarBitmapCheckBoxUnCheckedGrayed As Bitmap
    Private mVarECTWindowDoorsExist As Boolean
    Private mVarECTConstructionsExist As Boolean
    Private mVarECTMaterialsExist As Boolean
    ''' <summary>
    ''' Loads the four embedded checkbox images through GetBitmapRes. Each call creates new Bitmap
    ''' objects and replaces the previous ones.
    ''' </summary>
    Public Sub initPictures(Optional ByVal pPath As String = "")
        BitmapCheckBoxChecked = GetBitmapRes("CheckboxChecked.jpg")
        BitmapCheckBoxCheckedGrayed = GetBitmapRes("CheckboxCheckedGrayed.jpg")
        BitmapCheckBoxUnChecked = GetBitmapRes("CheckboxUnChecked.jpg")
        BitmapCheckBoxUnCheckedGrayed = GetBitmapRes("CheckboxUnCheckedGrayed.jpg")
    End Sub

    Private Function GetBitmapRes(ByVal pBmpResourceName As String) As Bitmap
        Dim assembly As System.Reflection.Assembly = System.Reflection.Assembly.GetAssembly(Me.GetType)
        ' The resource name is the namespace prefix plus the file name, e.g.
        ' "TORRODOR.BelriVan.CheckboxChecked.jpg". When no such resource exists the stream is
        ' Nothing and FromStream throws.
        Dim imageStream As System.IO.Stream = assembly.GetManifestResourceStream("TORRODOR.BelriVan." + pBmpResourceName) 'im Projects unter My Project die ressource eintragen: nur den Dateinamen z.B. CheckboxChecked.jpg
        Dim myBMP As Bitmap = System.Drawing.Image.FromStream(imageStream)
        Return myBMP 'Pixel sollten bei 16 X 16 liegen
    End Function

    ''' <summary>
    ''' Rebuilds the object links that the XML keeps only as UniqueID strings, and sets derived
    ''' flags, for geometry areas, their window/doors, construction layer materials and window/door
    ''' body materials. It also sets print flags so each construction or window/door with the same
    ''' requirement type is marked for printing once. Links are resolved through
    ''' BelriVanM.gBelriVanUtils lookups that take this object and an ID. SetDummys reads the
    ''' WindowDoorsExist flags set here, so this method runs before it.
    ''' </summary>
    Public Sub SetReferences()
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim tmpBoolean As Boolean
        ' Two separate keyed collections hold the construction keys and the window/door keys, so a
        ' construction and a window/door sharing an ID and type do not suppress each other.
        Dim coll As Collection = New Collection
        Dim collWindowDoor As Collection = New Collection
        Dim key As String

        ' The properties having a link must restored
        ' Because the xml-Serializer is not suitable for this
        ' Everything else has to be done in the derived class
        ' which will be saved / restored by the xml-Serializer
        ' --------------------------------------------------------------------------
        ' -- Geometry --
        If Not Me.ECTGeometries Is Nothing AndAlso Me.ECTGeometries.Length > 0 Then
            For i = 0 To Me.ECTGeometries.Length - 1
                'Loop: ECTGeometryAreas
                If Not Me.ECTGeometries(i).ECTGeometryAreas Is Nothing AndAlso Me.ECTGeometries(i).ECTGeometryAreas.Length > 0 Then
                    For j = 0 To Me.ECTGeometries(i).ECTGeometryAreas.Length - 1
                        ' Construction
                        Me.ECTGeometries(i).ECTGeometryAreas(j).Construction = BelriVanM.gBelriVanUtils.FindECTConstructionByUniqueID(Me, Me.ECTGeometries(i).ECTGeometryAreas(j).ECTConstructionUniqueID)
                        ' The key joins the construction ID with the requirement type. For
                        ' example, ID "C1" with type 2 gives "C1-Typ-2".
                        key = Me.ECTGeometries(i).ECTGeometryAreas(j).ECTConstructionUniqueID & "-Typ-" & Me.ECTGeometries(i).ECTGeometryAreas(j).U_Anforderung_Typ
                        tmpBoolean = coll.Contains(key)
                        ' The first area with a given key prints and records the key, while later
                        ' areas with the same key do not. Type -1 never prints and is never
                        ' recorded. For areas (C1,2), (C1,2) and (C1,3), the result is True,
                        ' False, True.
                        If tmpBoolean = True Or Me.ECTGeometries(i).ECTGeometryAreas(j).U_Anforderung_Typ = -1 Then
                            Me.ECTGeometries(i).ECTGeometryAreas(j).PrintConstruction = False
                        Else
                            Me.ECTGeometries(i).ECTGeometryAreas(j).PrintConstruction = True
                            coll.Add(key, key)
                        End If
                        ' Neighbour
                        If Me.ECTGeometries(i).ECTGeometryAreas(j).Construction.CounstructionType = ENUMConstructionType.INTERMEDIATE_FLOOR_HEATFLOW_UPWARDS Then
                            Me.ECTGeometries(i).ECTGeometryAreas(j).NeighbourUnitName = BelriVanM.gBelriVanUtils.FindECTGeometryUnitByUniqueID(Me.ECTGeometries(i), Me.ECTGeometries(i).ECTGeometryAreas(j).ECTGeometryUnit1UniqueID).Name
                        ElseIf Me.ECTGeometries(i).ECTGeometryAreas(j).Construction.CounstructionType = ENUMConstructionType.INTERMEDIATE_FLOOR_NO_HEATFLOW Then
                            Me.ECTGeometries(i).ECTGeometryAreas(j).NeighbourUnitName = ""
                        Else
                            Me.ECTGeometries(i).ECTGeometryAreas(j).NeighbourUnitName = BelriVanM.gBelriVanUtils.FindECTGeometryUnitByUniqueID(Me.ECTGeometries(i), Me.ECTGeometries(i).ECTGeometryAreas(j).ECTGeometryUnit2UniqueID).Name
                        End If
                        'WindowDoors
                        If Not Me.ECTGeometries(i).ECTGeometryAreas(j).WindowsDoors Is Nothing Then
                            Me.ECTGeometries(i).ECTGeometryAreas(j).WindowDoorsExist = True
                        Else
                            Me.ECTGeometries(i).ECTGeometryAreas(j).WindowDoorsExist = False
                        End If
                        If Not Me.ECTGeometries(i).ECTGeometryAreas(j).WindowsDoors Is Nothing AndAlso Me.ECTGeometries(i).ECTGeometryAreas(j).WindowsDoors.Length > 0 Then
                            For k = 0 To Me.ECTGeometries(i).ECTGeometryAreas(j).WindowsDoors.Length - 1
                                ' Links each entry to its window/door by ID, then applies the same
                                ' first-occurrence print rule as for constructions, using
                                ' collWindowDoor.
                                Me.ECTGeometries(i).ECTGeometryAreas(j).WindowsDoors(k).WindowDoor = BelriVanM.gBelriVanUtils.FindECTWindowDoorByUniqueID(Me, Me.ECTGeometries(i).ECTGeometryAreas(j).WindowsDoors(k).ECTWindowDoorUniqueID)
                                'Bauteil drucken
                                ' In der Liste schauen ob Bauteilschluessel Print_Bauteil in der Menge enthalten
                                key = Me.ECTGeometries(i).ECTGeometryAreas(j).WindowsDoors(k).ECTWindowDoorUniqueID & "-Typ-" & Me.ECTGeometries(i).ECTGeometryAreas(j).WindowsDoors(k).U_Anforderung_Typ
                                tmpBoolean = collWindowDoor.Contains(key)
                                If tmpBoolean = True Or Me.ECTGeometries(i).ECTGeometryAreas(j).WindowsDoors(k).U_Anforderung_Typ = -1 Then
                                    Me.ECTGeometries(i).ECTGeometryAreas(j).WindowsDoors(k).PrintWindowDoor = False 'Bauteil nicht drucken
                                Else
                                    Me.ECTGeometries(i).ECTGeometryAreas(j).WindowsDoors(k).PrintWindowDoor = True 'Bauteil drucken
                                    collWindowDoor.Add(key, key) 'Der Key wird in die Liste aufgenommen
                                End If
                            Next
                        End If
                    Next
                End If
            Next
        End If
        ' -- Construction --
        ECTConstructionsExist = False
        If Not Me.ECTConstructions Is Nothing AndAlso Me.ECTConstructions.Length > 0 Then
            ECTConstructionsExist = True
            For i = 0 To Me.ECTConstructions.Length - 1
                ' Constructions without Addons, without Layers, or with an empty Layers array are
                ' skipped.
                If Not Me.ECTConstructions(i).Addons Is Nothing AndAlso Not Me.ECTConstructions(i).Addons.Layers Is Nothing AndAlso Me.ECTConstructions(i).Addons.Layers.Length > 0 Then
                    For j = 0 To Me.ECTConstructions(i).Addons.Layers.Length - 1
                        If Not Me.ECTConstructions(i).Addons.Layers(j).Materials Is Nothing Then
                            '-------------------------- Material -------------------------
                            If Me.ECTConstructions(i).Addons.Layers(j).Materials.Length > 0 Then
                                For k = 0 To Me.ECTConstructions(i).Addons.Layers(j).Materials.Length - 1
                                    If Not Me.ECTConstructions(i).Addons.Layers(j).Materials(k) Is Nothing Then
                                        Me.ECTConstructions(i).Addons.Layers(j).Materials(k).Material = BelriVanM.gBelriVanUtils.FindMaterialByUniqueID(Me, Me.ECTConstructions(i).Addons.Layers(j).Materials(k).MaterialUniqueID)
                                        Me.ECTConstructions(i).Addons.Layers(j).Materials(k).BinderMaterial = BelriVanM.gBelriVanUtils.FindMaterialByUniqueID(Me, Me.ECTConstructions(i).Addons.Layers(j).Materials(k).BinderMaterialUniqueID)
                                    End If
                                Next
                            End If
                            '-------------------------- Material -------------------------
                            '-------------------------- InhomogeneousSetting-Material ----
                            If Me.ECTConstructions(i).Addons.Layers(j).LayerType = ENUMLayerType.inhomogeneous AndAlso Not Me.ECTConstructions(i).Addons.Layers(j).InhomogeneousSettings Is Nothing AndAlso Not Me.ECTConstructions(i).Addons.Layers(j).InhomogeneousSettings.Material Is Nothing Then
                                ' This block sits inside the Materials-not-Nothing test, so
                                ' inhomogeneous materials are relinked only when the layer's
                                ' Materials array is set. An inhomogeneous layer without
                                ' InhomogeneousSettings has nothing to relink here.
                                For k = 0 To Me.ECTConstructions(i).Addons.Layers(j).InhomogeneousSettings.Material.Length - 1
                                    If Not Me.ECTConstructions(i).Addons.Layers(j).InhomogeneousSettings.Material(k) Is Nothing Then
                                        Me.ECTConstructions(i).Addons.Layers(j).InhomogeneousSettings.Material(k).Material = BelriVanM.gBelriVanUtils.FindMaterialByUniqueID(Me, Me.ECTConstructions(i).Addons.Layers(j).InhomogeneousSettings.Material(k).MaterialUniqueID)
                                    End If
                                Next
                            End If
                            '-------------------------- InhomogeneousSetting-Material ----
                        End If
                    Next
                End If
            Next
        End If
        '-- WindowDoor --
        ECTWindowDoorsExist = False
        ' Links the glass, frame and window-bar materials of each window/door body. Window/doors
        ' without Addons or Body are skipped.
        If Not Me.ECTWindowDoors Is Nothing AndAlso Me.ECTWindowDoors.Length > 0 Then
            ECTWindowDoorsExist = True
            For i = 0 To Me.ECTWindowDoors.Length - 1
                If Not Me.ECTWindowDoors(i).Addons Is Nothing AndAlso Not Me.ECTWindowDoors(i).Addons.Body Is Nothing Then
                    Me.ECTWindowDoors(i).Addons.Body.GlasMaterial = BelriVanM.gBelriVanUtils.FindMaterialByUniqueID(Me, Me.ECTWindowDoors(i).Addons.Body.GlasMaterialUniqueID)
                    Me.ECTWindowDoors(i).Addons.Body.FrameMaterial = BelriVanM.gBelriVanUtils.FindMaterialByUniqueID(Me, Me.ECTWindowDoors(i).Addons.Body.FrameMaterialUniqueID)
                    Me.ECTWindowDoors(i).Addons.Body.WindowbarMaterial = BelriVanM.gBelriVanUtils.FindMaterialByUniqueID(Me, Me.ECTWindowDoors(i).Addons.Body.WindowbarMaterialUniqueID)
                End If
            Next
        End If
        '-- Material --
        ECTMaterialsExist = False
        ' For materials only the existence flag is set; materials carry no links to rebuild here.
        If Not Me.ECTMaterials Is Nothing AndAlso Me.ECTMaterials.Length > 0 Then
            ECTMaterialsExist = True
        End If
        ' The properties having a link must restored
        ' Because the xml-Serializer is not suitable for this
        ' Everything else has to be done in the derived class
        ' which will be saved / restored by the xml-Serializer
        ' The link to a dummy is useful
    End Sub

    ''' <summary>
    ''' Fills gaps in the model with placeholder objects that use DUMMY_UNIQUE_ID and DUMMY_NAME. It
    ''' builds one dummy material, one window/door whose glass material points to it, one area
    ''' window/door entry, one layer and one inhomogeneous setting. Those single instances are then
    ''' attached wherever an area, layer or construction lacks the matching data. Every object that
    ''' receives a placeholder shares the same instance, so changing it through one owner changes it
    ''' for all. SetReferences runs first, so that WindowDoorsExist reflects the loaded arrays.
    ''' </summary>
    Public Sub SetDummys()
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim tmpECTMaterial As ECTMaterial
        Dim tmpECTMaterialAddons As ECTMaterialAddons
        Dim tmpECTMaterialAddonsPhysics As ECTMaterialAddonsPhysics
        Dim tmpECTWindowDoor As ECTWindowDoor
        Dim tmpECTWindowDoorAddons As ECTWindowDoorAddons
        Dim tmpECTWindowDoorAddonsAcustic As ECTWindowDoorAddonsAcustic
        Dim tmpECTWindowDoorAddonsBody As ECTWindowDoorAddonsBody
        Dim tmpECTWindowDoorAddonsPhysics As ECTWindowDoorAddonsPhysics
        Dim tmpECTGeometryAreaWindowDoor As ECTGeometryAreaWindowDoor
        Dim tmpECTConstructionAddonsLayersMaterial As ECTConstructionAddonsLayersMaterial
        Dim tmpECTConstructionAddonsLayer As ECTConstructionAddonsLayer
        Dim tmpECTConstructionAddonsLayersInhomogeneousSettingsMaterials As ECTConstructionAddonsLayersInhomogeneousSettingsMaterials
        Dim tmpECTConstructionAddonsLayersInhomogeneousSettings As ECTConstructionAddonsLayersInhomogeneousSettings

        ' -- Material --
        tmpECTMaterial = New ECTMaterial
        ' The dummy gets empty Addons and Physics objects, so code that walks into them finds
        ' non-Nothing values.
        tmpECTMaterial.Name = DUMMY_NAME
        tmpECTMaterial.UniqueID = DUMMY_UNIQUE_ID
        tmpECTMaterialAddons = New ECTMaterialAddons
        tmpECTMaterial.Addons = tmpECTMaterialAddons
        tmpECTMaterialAddonsPhysics = New ECTMaterialAddonsPhysics
        tmpECTMaterial.Addons.Physics = tmpECTMaterialAddonsPhysics

        ' -- WindowDoor with a Glas-Material --
        tmpECTWindowDoor = New ECTWindowDoor
        tmpECTWindowDoor.Name = DUMMY_NAME
        tmpECTWindowDoor.UniqueID = DUMMY_UNIQUE_ID
        tmpECTWindowDoorAddons = New ECTWindowDoorAddons
        tmpECTWindowDoor.Addons = tmpECTWindowDoorAddons
        tmpECTWindowDoorAddonsAcustic = New ECTWindowDoorAddonsAcustic
        tmpECTWindowDoor.Addons.Acustic = tmpECTWindowDoorAddonsAcustic
        tmpECTWindowDoorAddonsBody = New ECTWindowDoorAddonsBody
        tmpECTWindowDoor.Addons.Body = tmpECTWindowDoorAddonsBody
        ' The glass material ID points to the dummy material, so resolving it finds the dummy
        ' added below.
        tmpECTWindowDoor.Addons.Body.GlasMaterialUniqueID = tmpECTMaterial.UniqueID
        tmpECTWindowDoorAddonsPhysics = New ECTWindowDoorAddonsPhysics
        tmpECTWindowDoor.Addons.Physics = tmpECTWindowDoorAddonsPhysics
        ' --- Geometry, Area --
        tmpECTGeometryAreaWindowDoor = New ECTGeometryAreaWindowDoor
        ' Refers to the dummy window/door by ID. Count 0 keeps the placeholder at zero units.
        tmpECTGeometryAreaWindowDoor.ECTWindowDoorUniqueID = tmpECTWindowDoor.UniqueID
        tmpECTGeometryAreaWindowDoor.UniqueID = DUMMY_UNIQUE_ID
        tmpECTGeometryAreaWindowDoor.Count = 0

        ' -- Construction with layers --
        tmpECTConstructionAddonsLayersMaterial = New ECTConstructionAddonsLayersMaterial
        ' Layer placeholder holding one material entry that refers to the dummy material.
        tmpECTConstructionAddonsLayersMaterial.MaterialUniqueID = tmpECTMaterial.UniqueID
        tmpECTConstructionAddonsLayer = New ECTConstructionAddonsLayer
        tmpECTConstructionAddonsLayer.AddMaterial(tmpECTConstructionAddonsLayersMaterial)
        tmpECTConstructionAddonsLayer.UniqueID = DUMMY_UNIQUE_ID

        ' -- Construction with Inhomogeneous layer --
        tmpECTConstructionAddonsLayersInhomogeneousSettingsMaterials = New ECTConstructionAddonsLayersInhomogeneousSettingsMaterials
        ' Inhomogeneous-settings placeholder, also referring to the dummy material.
        tmpECTConstructionAddonsLayersInhomogeneousSettingsMaterials.MaterialUniqueID = tmpECTMaterial.UniqueID
        tmpECTConstructionAddonsLayersInhomogeneousSettingsMaterials.UniqueID = DUMMY_UNIQUE_ID
        tmpECTConstructionAddonsLayersInhomogeneousSettings = New ECTConstructionAddonsLayersInhomogeneousSettings
        tmpECTConstructionAddonsLayersInhomogeneousSettings.AddMaterial(tmpECTConstructionAddonsLayersInhomogeneousSettingsMaterials)

        ' --- Addings ---
        AddECTMaterial(tmpECTMaterial)

        ' The dummy material and window/door are added before the geometry loop, so their ID is
        ' already in ECTMaterials and ECTWindowDoors when the loop resolves window/door IDs.
        AddECTWindowDoor(tmpECTWindowDoor)

        'zone->Geometry->area->windowdoors
        If Not Me.ECTGeometries Is Nothing AndAlso Me.ECTGeometries.Length > 0 Then
            For i = 0 To Me.ECTGeometries.Length - 1
                'Loop: ECTGeometryAreas
                If Not Me.ECTGeometries(i).ECTGeometryAreas Is Nothing AndAlso Me.ECTGeometries(i).ECTGeometryAreas.Length > 0 Then
                    For j = 0 To Me.ECTGeometries(i).ECTGeometryAreas.Length - 1
                        ' Relinks the construction again, since this method can run without the
                        ' links being current.
                        Me.ECTGeometries(i).ECTGeometryAreas(j).Construction = BelriVanM.gBelriVanUtils.FindECTConstructionByUniqueID(Me, Me.ECTGeometries(i).ECTGeometryAreas(j).ECTConstructionUniqueID)
                        ' Only areas whose window/door array was Nothing when SetReferences ran
                        ' get the placeholder. All such areas receive the same
                        ' ECTGeometryAreaWindowDoor instance.
                        If Me.ECTGeometries(i).ECTGeometryAreas(j).WindowDoorsExist = False Then
                            Me.ECTGeometries(i).ECTGeometryAreas(j).AddWindowDoor(tmpECTGeometryAreaWindowDoor)
                            If Me.ECTGeometries(i).ECTGeometryAreas(j).WindowsDoors.Length > 0 Then
                                For k = 0 To Me.ECTGeometries(i).ECTGeometryAreas(j).WindowsDoors.Length - 1
                                    ' Resolves each entry's window/door by ID, which includes the
                                    ' dummy window/door added above.
                                    Me.ECTGeometries(i).ECTGeometryAreas(j).WindowsDoors(k).WindowDoor = BelriVanM.gBelriVanUtils.FindECTWindowDoorByUniqueID(Me, Me.ECTGeometries(i).ECTGeometryAreas(j).WindowsDoors(k).ECTWindowDoorUniqueID)
                                Next
                            End If
                        End If
                    Next
                End If
            Next
        End If

        'Construction->Addons->Layer
        ECTConstructionsExist = False
        ' The construction flag is recomputed here the same way as in SetReferences.
        If Not Me.ECTConstructions Is Nothing AndAlso Me.ECTConstructions.Length > 0 Then
            ECTConstructionsExist = True
            For i = 0 To Me.ECTConstructions.Length - 1
                If Not Me.ECTConstructions(i).Addons Is Nothing Then
                    If Not Me.ECTConstructions(i).Addons.Layers Is Nothing Then
                        If Me.ECTConstructions(i).Addons.Layers.Length > 0 Then
                            For j = 0 To Me.ECTConstructions(i).Addons.Layers.Length - 1
                                If Not Me.ECTConstructions(i).Addons.Layers(j).Materials Is Nothing Then
                                    ' Non-inhomogeneous layers that have materials always receive
                                    ' the shared dummy settings, replacing any settings they
                                    ' already held.
                                    If Not Me.ECTConstructions(i).Addons.Layers(j).LayerType = ENUMLayerType.inhomogeneous Then
                                        'mit dem tmpECTMaterial eintragen
                                        Me.ECTConstructions(i).Addons.Layers(j).InhomogeneousSettings = tmpECTConstructionAddonsLayersInhomogeneousSettings
                                    Else
                                        ' Inhomogeneous layers get the dummy settings only when
                                        ' they have none. When settings exist but have no material
                                        ' array, the dummy material is added to those settings
                                        ' instead.
                                        If Me.ECTConstructions(i).Addons.Layers(j).InhomogeneousSettings Is Nothing Then
                                            'mit dem tmpECTMaterial eintragen
                                            Me.ECTConstructions(i).Addons.Layers(j).InhomogeneousSettings = tmpECTConstructionAddonsLayersInhomogeneousSettings
                                        Else
                                            If Me.ECTConstructions(i).Addons.Layers(j).InhomogeneousSettings.Material Is Nothing Then
                                                Me.ECTConstructions(i).Addons.Layers(j).InhomogeneousSettings.AddMaterial(tmpECTConstructionAddonsLayersInhomogeneousSettingsMaterials)
                                            End If
                                        End If
                                    End If
                                Else
                                    ' A layer with no Materials array gets the dummy material
                                    ' entry. It does not receive inhomogeneous settings in this
                                    ' pass.
                                    Me.ECTConstructions(i).Addons.Layers(j).AddMaterial(tmpECTConstructionAddonsLayersMaterial)
                                End If
                            Next
                        End If
                    Else
                        ' A construction with Addons but no Layers array gets the shared dummy
                        ' layer. Layers(0) is then taken as that layer, and because every such
                        ' construction shares it, the settings assignment targets one object each
                        ' time. Constructions without Addons, or with an empty Layers array, are
                        ' left unchanged.
                        Me.ECTConstructions(i).Addons.AddLayer(tmpECTConstructionAddonsLayer)
                        Me.ECTConstructions(i).Addons.Layers(0).InhomogeneousSettings = tmpECTConstructionAddonsLayersInhomogeneousSettings
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Loads the checkbox bitmaps fresh, then gives each layer the pictures matching its
    ''' CalcThermic and CalcOI3 states. Every layer with the same state shares one Bitmap instance.
    ''' </summary>
    Public Sub SetPictures()
        initPictures()
        If Not Me.ECTConstructions Is Nothing AndAlso Me.ECTConstructions.Length > 0 Then
            Dim i As Integer           'Construction-Loop-Variable (0..n)
            Dim j As Integer           'ConstructionAddonsLayer-Loop-Variable (0..n)
            For i = 0 To Me.ECTConstructions.Length - 1
                If Not Me.ECTConstructions(i).Addons Is Nothing AndAlso Not Me.ECTConstructions(i).Addons.Layers Is Nothing AndAlso Me.ECTConstructions(i).Addons.Layers.Length > 0 Then
                    For j = 0 To Me.ECTConstructions(i).Addons.Layers.Length - 1
                        'CalcThermischCheckBox
                        Select Case Me.ECTConstructions(i).Addons.Layers(j).CalcThermic
                            Case ENUMCalcThermicType.FLEX_CHECKBOX_STATE_CHECKED
                                Me.ECTConstructions(i).Addons.Layers(j).CalcThermicPicture = BitmapCheckBoxChecked
                            Case ENUMCalcThermicType.FLEX_CHECKBOX_STATE_CHECKED_GRAYED
                                Me.ECTConstructions(i).Addons.Layers(j).CalcThermicPicture = BitmapCheckBoxCheckedGrayed
                            Case ENUMCalcThermicType.FLEX_CHECKBOX_STATE_UNCHECKED
                                Me.ECTConstructions(i).Addons.Layers(j).CalcThermicPicture = BitmapCheckBoxUnChecked
                            Case ENUMCalcThermicType.FLEX_CHECKBOX_STATE_UNCHECKED_GRAYED
                                Me.ECTConstructions(i).Addons.Layers(j).CalcThermicPicture = BitmapCheckBoxUnCheckedGrayed
                        End Select
                        'CalcOI3CheckBox
                        Select Case Me.ECTConstructions(i).Addons.Layers(j).CalcOI3
                            Case ENUMCalcThermicType.FLEX_CHECKBOX_STATE_CHECKED
                                Me.ECTConstructions(i).Addons.Layers(j).CalcOI3Picture = BitmapCheckBoxChecked
                            Case ENUMCalcThermicType.FLEX_CHECKBOX_STATE_CHECKED_GRAYED
                                Me.ECTConstructions(i).Addons.Layers(j).CalcOI3Picture = BitmapCheckBoxCheckedGrayed
                            Case ENUMCalcThermicType.FLEX_CHECKBOX_STATE_UNCHECKED
                                Me.ECTConstructions(i).Addons.Layers(j).CalcOI3Picture = BitmapCheckBoxUnChecked
                            Case ENUMCalcThermicType.FLEX_CHECKBOX_STATE_UNCHECKED_GRAYED
                                Me.ECTConstructions(i).Addons.Layers(j).CalcOI3Picture = BitmapCheckBoxUnCheckedGrayed
                        End Select
                    Next
                End If
            Next
        End If
    End Sub

    '##ModelId=46DFB40B00DC
    Public Function Version() As String
        ' Builds a description from the assembly location, the assembly version and the schema
        ' version name, for example ending in "SchemaVersion:SchemaVersion_36". If reading the
        ' assembly data fails, the exception message is returned instead of throwing.
        Dim newAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetAssembly(Me.GetType)
        ' Display the path to the executing assembly, 
        ' and an Assembly object describing it.
        Dim tmpstrVersion As String = ""
        Try
            ' Get the location of the assembly by getting the 
            ' executing assembly (the current assembly),
            ' and then getting the location from that Assembly object. 
            tmpstrVersion = "Name:" & newAssembly.CodeBase & _
                            " Version :" & newAssembly.GetName.Version().ToString & _
                            "SchemaVersion:" & Me.SchemaVersion.ToString()
        Catch ex As Exception
            tmpstrVersion = ex.Message
        End Try
        Return tmpstrVersion
    End Function
    '--------------------------------------------------------------------------
    ' Add
    '--------------------------------------------------------------------------

    '##ModelId=46E958650348
    Public Sub AddECTMaterial(ByVal pMaterial As ECTMaterial)
        ' i is the slot to write, and -1 means write nothing. A Nothing array becomes a one-slot
        ' array with i = 0. An unmatched ID grows the array by one and writes at the new end. A
        ' matched ID overwrites that slot only if the incoming material has a later DateChanged.
        ' Example: three materials, ID not found, ReDim to UBound 3, and the material lands in
        ' slot 3.
        Dim i As Integer = -1

        If Me.ECTMaterials Is Nothing Then
            Dim newArr(0) As ECTMaterial
            Me.ECTMaterials = newArr
            i = 0
        Else
            Dim tmpMaterial As ECTMaterial
            Dim found As Boolean = False
            i = -1
            For index As Integer = 0 To Me.ECTMaterials.Length - 1
                tmpMaterial = Me.ECTMaterials(index)
                If tmpMaterial.UniqueID = pMaterial.UniqueID Then
                    found = True
                    ' Keeps the stored material when it is at least as new, so equal dates leave
                    ' the existing object in place.
                    If tmpMaterial.DateChanged >= pMaterial.DateChanged Then
                        Exit For
                    End If
                    i = index
                    Exit For
                End If
            Next
            If Not found Then
                Dim newArr() As ECTMaterial = Me.ECTMaterials
                ' ReDim Preserve copies the old elements into a new, longer array. For an empty
                ' array, UBound is -1, so the new array has one slot.
                ReDim Preserve newArr(UBound(Me.ECTMaterials) + 1)
                Me.ECTMaterials = newArr
                i = UBound(Me.ECTMaterials)
            End If
        End If
        If i <> -1 Then
            Me.ECTMaterials(i) = pMaterial
        End If
    End Sub

    '##ModelId=46E958800177
    Public Sub AddECTConstruction(ByVal pECTConstruction As ECTConstruction)
        ' Same rules as AddECTMaterial: dedupe by UniqueID, with a later DateChanged replacing the
        ' stored construction.
        Dim i As Integer = -1

        If Me.ECTConstructions Is Nothing Then
            Dim newArr(0) As ECTConstruction
            Me.ECTConstructions = newArr
            i = 0
        Else
            Dim tmpConstruction As ECTConstruction
            Dim found As Boolean = False
            i = -1
            For index As Integer = 0 To Me.ECTConstructions.Length - 1
                tmpConstruction = Me.ECTConstructions(index)
                If tmpConstruction.UniqueID = pECTConstruction.UniqueID Then
                    found = True
                    If tmpConstruction.DateChanged >= pECTConstruction.DateChanged Then
                        Exit For
                    End If
                    i = index
                    Exit For
                End If
            Next
            If Not found Then
                Dim newArr() As ECTConstruction = Me.ECTConstructions
                ReDim Preserve newArr(UBound(Me.ECTConstructions) + 1)
                Me.ECTConstructions = newArr
                i = UBound(Me.ECTConstructions)
            End If
        End If
        If i <> -1 Then
            Me.ECTConstructions(i) = pECTConstruction
        End If
    End Sub

    '##ModelId=46E958E000C8
    Public Sub AddECTWindowDoor(ByVal pECTWindowDoor As ECTWindowDoor)
        ' Same rules as AddECTMaterial, applied to window/doors.
        Dim i As Integer = -1

        If Me.ECTWindowDoors Is Nothing Then
            Dim newArr(0) As ECTWindowDoor
            Me.ECTWindowDoors = newArr
            i = 0
        Else
            Dim tmpWindowDoor As ECTWindowDoor
            Dim found As Boolean = False
            i = -1
            For index As Integer = 0 To Me.ECTWindowDoors.Length - 1
                tmpWindowDoor = Me.ECTWindowDoors(index)
                If tmpWindowDoor.UniqueID = pECTWindowDoor.UniqueID Then
                    found = True
                    If tmpWindowDoor.DateChanged >= pECTWindowDoor.DateChanged Then
                        Exit For
                    End If
                    i = index
                    Exit For
                End If
            Next
            If Not found Then
                Dim newArr() As ECTWindowDoor = Me.ECTWindowDoors
                ReDim Preserve newArr(UBound(Me.ECTWindowDoors) + 1)
                Me.ECTWindowDoors = newArr
                i = UBound(Me.ECTWindowDoors)
            End If
        End If
        If i <> -1 Then
            Me.ECTWindowDoors(i) = pECTWindowDoor
        End If
    End Sub

    '##ModelId=46E9591202EE
    Public Sub AddECTGeometry(ByVal pECTGeometry As ECTGeometry)
        ' Always appends, with no ID check, so adding the same geometry twice stores it twice.
        Dim newArr() As ECTGeometry
        If Me.ECTGeometries Is Nothing Then
            ReDim newArr(0)
            Me.ECTGeometries = newArr
        Else
            newArr = Me.ECTGeometries
            ReDim Preserve newArr(UBound(Me.ECTGeometries) + 1)
            Me.ECTGeometries = newArr
        End If
        Me.ECTGeometries(UBound(Me.ECTGeometries)) = pECTGeometry
    End Sub

    '##ModelId=46E968F30047
    Public Sub AddECTZone(ByVal pECTZone As ECTZone)
        ' Always appends, like AddECTGeometry.
        Dim newArr() As ECTZone
        If Me.ECTZones Is Nothing Then
            ReDim newArr(0)
            Me.ECTZones = newArr
        Else
            newArr = Me.ECTZones
            ReDim Preserve newArr(UBound(Me.ECTZones) + 1)
            Me.ECTZones = newArr
        End If
        Me.ECTZones(UBound(Me.ECTZones)) = pECTZone
    End Sub

    '##ModelId=46E969180163
    Public Sub AddAssignedECTGeometryUnitToECTZone(ByVal pECTZone As ECTZone, ByVal pUniqueID As String)
        ' Changes the passed zone, not this object's arrays. Each call appends a new entry holding
        ' the given ID, with no check for duplicates.
        Dim newArr() As ECTZoneAssignedECTGeometryUnit
        If pECTZone.AssignedECTGeometryUnits Is Nothing Then
            ReDim newArr(0)
            pECTZone.AssignedECTGeometryUnits = newArr
        Else
            newArr = pECTZone.AssignedECTGeometryUnits
            ReDim Preserve newArr(UBound(pECTZone.AssignedECTGeometryUnits) + 1)
            pECTZone.AssignedECTGeometryUnits = newArr
        End If
        pECTZone.AssignedECTGeometryUnits(UBound(pECTZone.AssignedECTGeometryUnits)) = New ECTZoneAssignedECTGeometryUnit With {.ECTGeometryUnitUniqueId = pUniqueID}

    End Sub

    '##ModelId=46E95D8600CF
    Public Sub AddBelriVan(ByVal pBelriVan As BelriVan)
        ' Merges another model into this one. Materials, constructions and window/doors go through
        ' the deduping Add methods, while geometries and zones are appended. The objects are
        ' shared, not copied, and no links are rebuilt, so SetReferences has to run afterwards for
        ' the merged data.
        Dim tmpMaterial As ECTMaterial
        Dim tmpECTConstruction As ECTConstruction
        Dim tmpWindowDoor As ECTWindowDoor
        Dim tmpGeometry As ECTGeometry
        Dim tmpZone As ECTZone

        If Not pBelriVan.ECTMaterials Is Nothing Then
            For Each tmpMaterial In pBelriVan.ECTMaterials
                Me.AddECTMaterial(tmpMaterial)
            Next
        End If
        If Not pBelriVan.ECTConstructions Is Nothing Then
            For Each tmpECTConstruction In pBelriVan.ECTConstructions
                Me.AddECTConstruction(tmpECTConstruction)
            Next
        End If
        If Not pBelriVan.ECTWindowDoors Is Nothing Then
            For Each tmpWindowDoor In pBelriVan.ECTWindowDoors
                Me.AddECTWindowDoor(tmpWindowDoor)
            Next
        End If
        If Not pBelriVan.ECTGeometries Is Nothing Then
            For Each tmpGeometry In pBelriVan.ECTGeometries
                Me.AddECTGeometry(tmpGeometry)
            Next
        End If
        If Not pBelriVan.ECTZones Is Nothing Then
            For Each tmpZone In pBelriVan.ECTZones
                Me.AddECTZone(tmpZone)
            Next
        End If
    End Sub
    '--------------------------------------------------------------------------
    ' Find
    '--------------------------------------------------------------------------

    '##ModelId=46E9590A0341
    Public Function FindECTWindowDoor(ByVal pUniqueID As String) As ECTWindowDoor
        ' Returns the first window/door with the given ID, or Nothing. For Each over a Nothing
        ' array throws NullReferenceException, so ECTWindowDoors has to be set.
        Dim tmpWindowDoor As ECTWindowDoor

        For Each tmpWindowDoor In Me.ECTWindowDoors
            If tmpWindowDoor.UniqueID = pUniqueID Then
                Return tmpWindowDoor
            End If
        Next

        Return Nothing
    End Function

    '##ModelId=46E958930129
    Public Function FindECTConstruction(ByVal pUniqueID As String) As ECTConstruction
        ' Same search as FindECTWindowDoor, over constructions; ECTConstructions has to be set.
        Dim tmpECTConstruction As ECTConstruction

        For Each tmpECTConstruction In Me.ECTConstructions
            If tmpECTConstruction.UniqueID = pUniqueID Then
                Return tmpECTConstruction
            End If
        Next

        Return Nothing
    End Function

    '##ModelId=46E9586C00B9
    Public Function FindECTMaterial(ByVal pUniqueID As String) As ECTMaterial
        ' Same search as FindECTWindowDoor, over materials; ECTMaterials has to be set.
        Dim tmpMaterial As ECTMaterial

        For Each tmpMaterial In Me.ECTMaterials
            If tmpMaterial.UniqueID = pUniqueID Then
                Return tmpMaterial
            End If
        Next

        Return Nothing
    End Function

    '##ModelId=46E95B0E0000
    Public Sub New()
        ' XmlSerializer creates objects through this parameterless constructor, so InitGlobals
        ' runs for every deserialized model too.
        Call InitGlobals()
    End Sub
End Class

''' <summary>
''' Like every enum here without XmlEnum, its members are written in XML by name, so renaming a
''' member changes the XML and breaks reading older files.
''' </summary>
<Serializable()> _
Public Enum ENUMECTGeometryShapeType _
    As Integer
    Direkt = 0
End Enum

<Serializable()> _
Public Enum ENUMECTGeometryVolumeType _
    As Integer
    Direkt = 0
End Enum

''' <summary>
''' The values 0 to 11 are what geometry units store; only the two earth members carry XML names
''' that differ from the identifiers.
''' </summary>
<Serializable()> _
Public Enum ENUMECTGeometryUnitType _
    As Integer
    Exterior = 0
    ''' <summary>
    ''' Identifiers cannot contain a dot, so XmlEnum supplies the XML text with the dot while the
    ''' member name drops it.
    ''' </summary>
    <XmlEnum("Earth_more_than_1.5m_below")> [Earth_more_than_15m_below] = 1
    <XmlEnum("Earth_less_than_1.5m_below")> [Earth_less_than_15m_below] = 2
    Interior = 3
    Cellar = 4
    Stairway = 5
    Garage = 6
    Wintergarden = 7
    Attic = 8
    Neighbour = 9
    Deep_level_garage = 10
    Other_appartment = 11

End Enum

''' <summary>
''' Standardized List of means of the layers for constructions
''' </summary>
<Serializable()> _
Public Enum ECTMaterialAddonsMaterialType _
    As Integer
    ''' <summary>
    ''' The values 0 to 26 are serialized by name; the long names below are also their XML text.
    ''' </summary>
    ISOLATION = 0
    BRICK = 1
    WOOD = 2
    PLASTER = 3
    WINDOWS = 4
    DOOR = 5
    ENVIRONMENTALLY_COMPATIBLE = 6
    AIR = 7
    CONCRETE = 8
    MATERIAL_FOR_WALLS = 9
    MATERIAL_FOR_FLOOR = 10
    MATERIAL_FOR_SLABS = 11
    MATERIAL_FOR_ROOFS = 12
    TRANSPARENT_ISOLATION = 13
    GLAS = 14
    FRAME = 15
    METAL = 16
    ISOLATING_GLAZING = 17
    ECO_BALANCED_PROPERTIES_AVALIABLE = 18
    ECO_BALANCED_BENCHMARK = 19
    ECO_BALANCED_PRODUCT = 20
    NON_VENTILATED_AIR_SPACE_LENGTH_WIDTH_MORE_THAN_10_TIMES_THICKNESS = 21
    NON_VENTILATED_AIR_SPACE_SMALL_OR_DEVIDED = 22
    INSULATION_WITH_BINDERS_POSSIBLE = 23
    VERTICAL_AIR_LAYER = 24
    HORIZONTAL_AIR_LAYER_WITH_HEAT_FLOW_UPWARDS = 25
    HORIZONTAL_AIR_LAYER_WITH_HEAT_FLOW_DOWNWARDS = 26
End Enum

''' <summary>
''' Used by SetPictures for both the CalcThermic and the CalcOI3 states of a layer.
''' </summary>
<Serializable()> _
Public Enum ENUMCalcThermicType _
    As Integer
    FLEX_CHECKBOX_STATE_CHECKED = 0
    FLEX_CHECKBOX_STATE_CHECKED_GRAYED = 1
    FLEX_CHECKBOX_STATE_UNCHECKED = 2
    FLEX_CHECKBOX_STATE_UNCHECKED_GRAYED = 3
End Enum

''' <summary>
''' SetReferences branches on INTERMEDIATE_FLOOR_HEATFLOW_UPWARDS and INTERMEDIATE_FLOOR_NO_HEATFLOW
''' to pick a neighbour unit name.
''' </summary>
<Serializable()> _
Public Enum ENUMConstructionType _
    As Integer
    EXTERNAL_WALL = 0
    EXTERNAL_WALL_TO_EARTH = 1
    INTERNAL_WALL = 2
    ROOF = 3
    GROUND_FLOOR = 4
    INTERMEDIATE_FLOOR_NO_HEATFLOW = 5
    INTERMEDIATE_FLOOR_HEATFLOW_UPWARDS = 6
    INTERMEDIATE_FLOOR_HEATFLOW_DOWNWARDS = 7
    SLAB_OVER_THOROUGHFARE = 8
    EXTERNAL_WALL_REAR_VENTILATED = 9
    ROOF_REAR_VENTILATED = 10
End Enum

<Serializable()> _
Public Enum ENUMShadowInputType _
    As Integer
    Detailed = 0
    Direct = 1
End Enum

<Serializable()> _
Public Enum ENUMSchemaVersion _
    As Integer
    ''' <summary>
    ''' The only member, so a new model defaults to this version.
    ''' </summary>
    SchemaVersion_36 = 0
End Enum

<Serializable()> _
Public Enum ENUMMaterialBaseUnit _
    As Integer
    PIECE = 0
    L = 1
    M3 = 2
    M2 = 3
    KG = 4
    M = 5
End Enum

<Serializable()> _
Public Enum ENUMMaterialMeasurePossibilitiesType _
    As Integer
    UNDEF = 0
    VALUES = 1
    MIN_MAX = 2
End Enum


<Serializable()> _
Public Enum ECTMaterialAddonsMaterialBinderType _
    As Integer
    Normal = 0
    Recessed = 1
End Enum

<Serializable()> _
Public Enum ENUMEntryType _
   As Integer
    Absolute = 0
    Percentual = 1
End Enum
<Serializable()> _
Public Enum ENUMInputType _
   As Integer
    Direkt = 0
    Detailed = 1
    Reference = 2
End Enum

''' <summary>
''' SetReferences and SetDummys give inhomogeneous layers separate handling of their
''' InhomogeneousSettings.
''' </summary>
<Serializable()> _
Public Enum ENUMLayerType _
   As Integer
    homogeneous = 0
    inhomogeneous = 1
End Enum

<Serializable()> _
Public Enum ENUMThermalBridgeGenerationType _
   As Integer
    User = 0
    Automatic = 1
End Enum

<Serializable()> _
Public Enum ENUMThermalBridgeType _
    As Integer
    ''' <summary>
    ''' Identifiers cannot start with a digit, so the members carry an Item prefix and XmlEnum
    ''' writes "2D" and "3D".
    ''' </summary>
    <XmlEnum("2D")> Item2D = 0
    <XmlEnum("3D")> Item3D = 1
End Enum


<Serializable()> _
Public Enum ENUMThermalMassInputType _
    As Integer
    NOT_DEFINED = 0
    Calculated = 1
    FreeInput = 2
End Enum

<Serializable()> _
Public Enum ENUMWindowDoorType _
    As Integer
    EXTERNALWINDOW = 0
    EXTERNALDOOR = 1
    INTERNALWINDOW = 2
    INTERNALDOOR = 3
End Enum


<Serializable()> _
Public Enum ENUMWindowDoorRenovationType _
    As Integer
    none = 0
    onlyInnerFillArea = 1
    complete = 2
End Enum

<Serializable()> _
Public Enum ENUMOrientation _
    As Integer
    horizontal = 0
    vertical = 1
End Enum
<Serializable()> _
Public Enum ENUMAirgapType _
  As Integer
    noAirGap = 0
    Level0 = 1
    Level1 = 2
    Level2 = 3
End Enum

<Serializable()> _
Public Enum ENUMCutToFallAreaType _
   As Integer
    undefinied = 0
    A = 1
    B = 2
    C = 3
End Enum

<Serializable()> _
Public Enum ENUMEpsilonType _
   As Integer
    Normal_high_emissivity = 0
    Low_emissivity = 1
    Specified_emissivity = 2
End Enum

<Serializable()> _
Public Enum ENUMMeanTemperatureType _
 As Integer
    M10 = 0
    P0 = 1
    P10 = 2
    P20 = 3
    P30 = 4

End Enum
''' <summary>
''' default is a keyword, so the member is bracketed; its XML text is still "default".
''' </summary>
<Serializable()> _
 Public Enum ENUMdeltaTType _
  As Integer
    [default] = 0
    userdefined = 1
End Enum


''' <summary>
''' Written by name in XML, like the other enums; NOT_DEFINED is 0 and therefore the default for
''' unset fields.
''' </summary>
<Serializable()> _
Public Enum ENUMConstructionInputType _
    As Integer
    NOT_DEFINED = 0
    SCHICHTAUFBAU = 1
    UWERT = 2
    RCWERT = 3
End Enum
