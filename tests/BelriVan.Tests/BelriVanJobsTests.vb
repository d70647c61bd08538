Imports System.Globalization
Imports System.IO
Imports System.Threading
Imports System.Threading.Tasks

Public Class BelriVanJobsTests

    ''' <summary>
    ''' Test data is read from a "Data" folder below the test run's base directory, so the XML files
    ''' must be copied next to the test assembly.
    ''' </summary>
    Private Shared Function DataFile(name As String) As String
        Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", name)
    End Function

    Private Shared Function LoadLibrary() As TORRODOR.BelriVan.BelriVan
        ' Each call parses Library.xml again and returns a new document, so a test can change the
        ' result without affecting the others.
        Return New BelriVanFactory().LoadBelriVanFromFile(DataFile("Library.xml"))
    End Function

    <Fact>
    Public Sub FactoryLoadsADocumentFromAFile()
        Dim doc = LoadLibrary()
        Assert.Equal(3, doc.ECTMaterials.Length)
        Assert.Equal(2, doc.ECTConstructions.Length)
        Assert.Equal(2, doc.ECTWindowDoors.Length)
        Assert.Equal("brick.png", doc.ECTMaterials(0).Addons.Display.texturename)
        Assert.Equal(1.23F, doc.ECTWindowDoors(0).Addons.Body.Width)
        Dim geometry = doc.ECTGeometries(0)
        ' Comparing the mapped IDs as an array checks both the number of units and that their file
        ' order is kept.
        Assert.Equal(New String() {"U1", "U2"}, geometry.ECTGeometryUnits.Select(Function(u) u.UniqueID).ToArray())
        Assert.Equal(2, geometry.ECTGeometryAreas(0).WindowsDoors.Length)
        Assert.Equal("U1", doc.ECTZones(0).AssignedECTGeometryUnits(0).ECTGeometryUnitUniqueId)
    End Sub

    <Fact>
    Public Sub FactoryGivesNothingForAnEmptyFileAndThrowsForABrokenOne()
        ' Path.GetTempFileName creates a zero-byte file, so the first load sees an empty file and
        ' is expected to return Nothing rather than throw.
        Dim file = Path.GetTempFileName()
        Try
            Assert.Null(New BelriVanFactory().LoadBelriVanFromFile(file))
            ' "soon" is not a valid date, so deserialization fails; the factory is expected to
            ' wrap that failure in an Exception whose message starts with "BelriVan_Deserialize:".
            System.IO.File.WriteAllText(file, "<BelriVan><ECTMaterials><Item><DateChanged>soon</DateChanged></Item></ECTMaterials><SchemaVersion>SchemaVersion_36</SchemaVersion></BelriVan>")
            Dim ex = Assert.Throws(Of Exception)(Function() New BelriVanFactory().LoadBelriVanFromFile(file))
            Assert.StartsWith("BelriVan_Deserialize:", ex.Message)
        Finally
            System.IO.File.Delete(file)
        End Try
    End Sub

    <Fact>
    Public Sub WholeDocumentAndSinglePartsSurviveSerialization()
        ' Serialize then Deserialize is a full round trip of the document, so the later assertions
        ' read values that passed through the XML form.
        Dim doc = TORRODOR.BelriVan.BelriVan.Deserialize(LoadLibrary().Serialize())
        Assert.Equal("W2", doc.ECTWindowDoors(1).UniqueID)
        Assert.Equal("U2", doc.ECTGeometries(0).ECTGeometryAreas(1).ECTGeometryUnit2UniqueID)

        ' Type B with height 2.5 and base length 3 is expected to give an area of 2.5 × 3 / 2 =
        ' 3.75 after the construction's own round trip.
        Dim cutToFall As New ECTConstructionAddonsLayersCutToFallArea With {.Typ = ENUMCutToFallAreaType.B, .HeightOfShapeElement = 2.5F, .BaseLengthOfShapeElement = 3}
        doc.ECTConstructions(0).Addons.Layers(0).AddCutToFallArea(cutToFall)
        ' The construction is round-tripped on its own, so the added cut-to-fall area and the
        ' layer values must survive the construction-level XML too.
        Dim construction = ECTConstruction.Deserialize(doc.ECTConstructions(0).Serialize())
        Assert.Equal(3.75F, construction.Addons.Layers(0).CutToFallAreas(0).area)
        Assert.Equal(0.25F, construction.Addons.Layers(0).Thickness)
        Assert.Equal("M1", construction.Addons.Layers(0).Materials(0).MaterialUniqueID)
        Dim window = ECTWindowDoor.Deserialize(doc.ECTWindowDoors(0).Serialize())
        Assert.Equal(1.48F, window.Addons.Body.Height)
        Assert.Equal("M3", window.Addons.Body.FrameMaterialUniqueID)
        Dim material = ECTMaterial.Deserialize(doc.ECTMaterials(0).Serialize())
        Assert.Equal("Brick", material.Name)
        Assert.True(material.Addons.MaterialTypeExists(ECTMaterialAddonsMaterialType.BRICK))
    End Sub

    <Fact>
    Public Sub LinksAreRestoredAndDummiesFillTheGaps()
        Dim doc = LoadLibrary()
        ' SetReferences turns the stored IDs into object links; Assert.Same checks that the linked
        ' object is the document's own instance, not an equal copy.
        doc.SetReferences()
        Dim wall = doc.ECTGeometries(0).ECTGeometryAreas(0)
        Dim roof = doc.ECTGeometries(0).ECTGeometryAreas(1)
        Assert.Same(doc.ECTConstructions(0), wall.Construction)
        Assert.Same(doc.ECTWindowDoors(1), wall.WindowsDoors(1).WindowDoor)
        Assert.Equal("Outside", wall.NeighbourUnitName)
        Assert.Same(doc.ECTMaterials(1), doc.ECTWindowDoors(0).Addons.Body.GlasMaterial)
        Assert.True(wall.WindowDoorsExist)
        ' The roof area holds no window or door entries, which gives the false case for the check
        ' on the wall.
        Assert.False(roof.WindowDoorsExist)

        ' SetDummys is expected to add one material (3 to 4) and to give the roof a single
        ' placeholder window entry with count 0, linked to the window door found by its ID.
        doc.SetDummys()
        Assert.Equal(4, doc.ECTMaterials.Length)
        Assert.Equal(1, roof.WindowsDoors.Length)
        Assert.Equal(0.0F, roof.WindowsDoors(0).Count)
        Assert.Same(doc.FindECTWindowDoor(roof.WindowsDoors(0).ECTWindowDoorUniqueID), roof.WindowsDoors(0).WindowDoor)

        doc.SetPictures()
        Assert.Equal(16, doc.ECTConstructions(0).Addons.Layers(0).CalcThermicPicture.Width)

        ' An inhomogeneous layer without its settings still gets its material linked.
        Dim inhomogeneous = LoadLibrary()
        ' The layer type is changed after loading, so the layer has no settings for the
        ' inhomogeneous case when SetReferences runs.
        inhomogeneous.ECTConstructions(0).Addons.Layers(0).LayerType = ENUMLayerType.inhomogeneous
        inhomogeneous.SetReferences()
        Assert.Same(inhomogeneous.ECTMaterials(0), inhomogeneous.ECTConstructions(0).Addons.Layers(0).Materials(0).Material)
    End Sub

    <Fact>
    Public Sub MergingKeepsTheNewerPartAndFindsByID()
        Dim target As New TORRODOR.BelriVan.BelriVan
        ' Round-tripping material M2 gives a separate copy, so its name and change date can be set
        ' before the library is merged in.
        Dim newer = ECTMaterial.Deserialize(LoadLibrary().ECTMaterials(1).Serialize())
        newer.Name = "Newer glass"
        newer.DateChanged = New Date(2021, 1, 1)
        target.AddECTMaterial(newer)
        ' Merging the library is expected to match M2 by ID, keeping three materials, and to keep
        ' the copy with the later change date, so "Newer glass" survives.
        target.AddBelriVan(LoadLibrary())
        Assert.Equal(3, target.ECTMaterials.Length)
        Assert.Equal("Newer glass", target.FindECTMaterial("M2").Name)
        Assert.Equal("Roof", target.FindECTConstruction("C2").Name)
        Assert.Equal("Door", target.FindECTWindowDoor("W2").Name)
        Assert.Null(target.FindECTWindowDoor("W9"))
        Assert.Equal(1, target.ECTGeometries.Length)
    End Sub

    <Fact>
    Public Sub AnOlderDocumentLoadsUpgraded()
        ' Version10.xml is expected to load with its schema version raised to SchemaVersion_36,
        ' and its IDs must still resolve to links after SetReferences.
        Dim doc = New BelriVanFactory().LoadBelriVanFromFile(DataFile("Version10.xml"))
        Assert.Equal(ENUMSchemaVersion.SchemaVersion_36, doc.SchemaVersion)
        doc.SetReferences()
        Dim area = doc.ECTGeometries(0).ECTGeometryAreas(0)
        Assert.Equal("U1", area.ECTGeometryUnit1UniqueID)
        Assert.Same(doc.ECTConstructions(0), area.Construction)
        Assert.Same(doc.ECTWindowDoors(0), area.WindowsDoors(0).WindowDoor)
    End Sub

    <Fact>
    Public Sub AFileThatIsNoDocumentIsRefused()
        Dim file = Path.GetTempFileName()
        Try
            System.IO.File.WriteAllText(file, "<Settings><Language>de</Language></Settings>")
            ' The load runs as a task so a hang ends the test after 30 seconds: Wait then returns
            ' False, nothing is thrown, and Assert.Throws fails. A failed load reaches the test
            ' wrapped in an AggregateException.
            Dim load = Task.Run(Function() New BelriVanFactory().LoadBelriVanFromFile(file))
            Dim ex = Assert.Throws(Of AggregateException)(Function() load.Wait(TimeSpan.FromSeconds(30)))
            Assert.StartsWith("BelriVan_Deserialize:", ex.InnerException.Message)
        Finally
            System.IO.File.Delete(file)
        End Try
    End Sub

    <Fact>
    Public Sub AVersion0ThicknessListComesThroughTheUpgrade()
        Dim xml = "<BelriVan><ECTMaterials><Item><Name>Brick</Name><UniqueID>M1</UniqueID><Addons><Quantity><Thickness>" &
                  "<Values><PossibleThickness><float>0.25</float><float>0.38</float></PossibleThickness></Values>" &
                  "</Thickness></Quantity><Physics /><Display /></Addons></Item></ECTMaterials></BelriVan>"
        ' The XML uses a PossibleThickness list of floats; the test expects those values to end up
        ' in PossibleValues.Values in the same order.
        Dim doc = New BelriVanFactory().BelriVan_Deserialize(xml)
        Assert.Equal(New Single() {0.25F, 0.38F}, doc.ECTMaterials(0).Addons.Quantity.Thickness.PossibleValues.Values)
    End Sub

    <Fact>
    Public Sub ConstructionValuesFollowTheConstructionType()
        Dim saved = Thread.CurrentThread.CurrentCulture
        ' The expected names contain "0.30m" with a period, so the culture is fixed to invariant
        ' and restored in Finally for the tests that follow.
        Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
        Try
            Dim doc = LoadLibrary()
            Dim wall = doc.ECTConstructions(0)
            Dim roof = doc.ECTConstructions(1)
            wall.InitRsiRseValues()
            roof.InitRsiRseValues()
            Assert.Equal(0.13F, wall.Addons.Physics.RS_i)
            Assert.Equal(0.04F, wall.Addons.Physics.RS_e)
            Assert.Equal(0.1F, roof.Addons.Physics.RS_i)
            Assert.True(wall.IsVerticalConstruction())
            Assert.False(roof.IsVerticalConstruction())
            ' The expected name is a type prefix, the thickness and the U value, and passing a
            ' prefix replaces the type part, as "X" shows.
            Assert.Equal("AW 0.30m U=0.28", wall.ReturnDefaultName())
            Assert.Equal("DA 0.40m U=0.20", roof.ReturnDefaultName())
            Assert.Equal("X 0.30m U=0.28", wall.ReturnDefaultName("X"))
        Finally
            Thread.CurrentThread.CurrentCulture = saved
        End Try
    End Sub

    <Fact>
    Public Sub WindowBodyIsSplitIntoFrameGlassAndBarPolygons()
        Dim window = LoadLibrary().ECTWindowDoors(0)
        ' UpdateRectangleBody is expected to rebuild the body materials as seven polygons: four
        ' frame pieces and one bar in M3, and two panes in M2.
        window.UpdateRectangleBody()
        Dim materials = window.Addons.Body.Materials
        Assert.Equal(7, materials.Length)
        ' Four frame pieces and one bar, between the two panes.
        Assert.Equal(5, materials.Count(Function(m) m.MaterialUniqueID = "M3"))
        Dim panes = materials.Where(Function(m) m.MaterialUniqueID = "M2").ToArray()
        Assert.Equal(2, panes.Length)
        Assert.Equal(0.5F, panes(0).Polygon(1).X - panes(0).Polygon(0).X, 4)
        Assert.Equal(0.63F, panes(1).Polygon(0).X, 4)

        ' Direct input: the glass fills the frame's inside, its share of the whole the glass ratio.
        window.Addons.Body.InputType = ENUMInputType.Direkt
        window.Addons.Body.Glasratio = 0.7F
        window.UpdateRectangleBody()
        Dim glass = window.Addons.Body.Materials.Single(Function(m) m.MaterialUniqueID = "M2").Polygon
        ' With width 1.23 and height 1.48 the whole body is 1.8204, so a glass ratio of 0.7 should
        ' give a glass rectangle of about 1.27428, compared to four decimal places.
        Assert.Equal(0.7F * 1.23F * 1.48F, (glass(2).X - glass(0).X) * (glass(2).Y - glass(0).Y), 4)

        ' With zero width, no polygons are built and Materials is expected to be Nothing.
        window.Addons.Body.Width = 0
        window.UpdateRectangleBody()
        Assert.Null(window.Addons.Body.Materials)
    End Sub

    <Fact>
    Public Sub PathPlaceholdersAreReplaced()
        Dim globals As New BelriVanGlobals("/tex/", "/cat/", "/prj")
        ' Expected results show the rest of the path upper-cased while the project path is
        ' inserted as given, and a placeholder without a configured path is kept.
        Assert.Equal("/prj\A.XML", globals.ExtractPath("$$projectpath$$\a.xml"))
        Assert.Equal("/TEX/WOOD.PNG", globals.ExtractPath(BelriVanGlobals.TEXTUREPATH & "wood.png"))
        Assert.Equal("$$QUAVOLIODBPATH$$X", globals.ExtractPath(BelriVanGlobals.QUAVOLIOPATH & "x"))
        Assert.NotNull(globals.Textures)
        ' 16777217 is 2^24 + 1, the smallest positive integer a Single cannot hold exactly, so
        ' this check fails if vb_val rounds through Single.
        Assert.Equal(16777217, CInt(Utilities.vb_val("16777217", VariantType.Integer)))
    End Sub

End Class
