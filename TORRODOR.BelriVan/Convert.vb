' Brings an XML document, passed in as a string, up to the newest schema version by running one
' conversion step per version until the stored version reaches the number taken from
' ENUMSchemaVersion. _Convert_Document_To_Current_Version parses the string, reads
' /BelriVan/SchemaVersion through GetSchemaVersion and calls the Convert_NNN_to_MMM routine that
' matches the current version. Every routine edits the same XmlDocument in place and ends by
' writing its target number with SetSchemaVersion, which is what lets the loop advance. Steps must
' run in ascending order, because later ones select or position nodes that earlier ones create or
' rename. The helpers at the end create, insert, delete and rename elements relative to sibling
' nodes for all steps.
#Region "Imports"

Imports System.Xml
Imports TORRODOR.BelriVan.Utilities

#End Region

''' <summary>
''' Friend scope limits the module to its own assembly, and every step and helper inside is Private,
''' so _Convert_Document_To_Current_Version is the only member callable from outside the module.
''' </summary>
Friend Module Convert

#Region "Constants"

    ''' <summary>
    ''' Text that comes before the number both in the ENUMSchemaVersion member names and in the
    ''' SchemaVersion element. Its length, 14 characters, is what gets cut off to leave the digits,
    ''' so "SchemaVersion_36" yields "36".
    ''' </summary>
    Private Const SchemaversionStringPrefix As String = "SchemaVersion_"

#End Region

#Region "Main conversion entry function"

    ''' <summary>
    ''' Returns True and replaces pXml with the converted XML once the document reaches the target
    ''' version. It returns False and leaves pXml untouched when no step exists for the stored
    ''' version or a step fails to raise it. Malformed input is not caught here: LoadXml raises an
    ''' XmlException to the caller. A document already at or above the target version skips the
    ''' loop, is re-serialized and gives True.
    ''' </summary>
    Friend Function _Convert_Document_To_Current_Version(ByRef pXml As String) As Boolean
        Dim Version, LastVersion As Integer
        Dim LastString As String
        Dim Schemaversionstring() As String
        Dim resultString As System.IO.StringWriter
        Dim xmlWriter As System.Xml.XmlTextWriter

        Dim XMLDOM As New Xml.XmlDocument
        ' With no resolver, LoadXml does not fetch external DTDs or entities that the input refers
        ' to.
        XMLDOM.XmlResolver = Nothing
        '# Load the xml string into the XDoc
        XMLDOM.LoadXml(pXml)

        ' Enum.GetNames returns the member names of ENUMSchemaVersion as strings. Only the entry
        ' at index 0 is used below to set the target version.
        Schemaversionstring = System.Enum.GetNames(GetType(ENUMSchemaVersion))

        ' LastString must carry the SchemaversionStringPrefix, because the next line cuts exactly
        ' that many characters from its left.
        LastString = Schemaversionstring(0)
        ' Right keeps the characters after the prefix and Val reads them as a number. For a name
        ' "SchemaVersion_36" that is Right(name, 16 - 14) = "36", so LastVersion is 36 and the
        ' loop stops once a step writes 36.
        LastVersion = Val(Right(LastString, Len(LastString) - Len(SchemaversionStringPrefix)))
        ' A document with no /BelriVan/SchemaVersion node reads as version 0, which sends it into
        ' Convert_000_to_002.
        Version = GetSchemaVersion(XMLDOM)
        ' Each pass runs exactly one step. Example: a document stored as SchemaVersion_33 with
        ' LastVersion 36 runs Convert_033_to_034, Convert_034_to_035 and Convert_035_to_036, then
        ' leaves the loop and is serialized.
        While (Version < LastVersion)
            Select Case Version
                ' There is no case for 1. Version 0 jumps straight to 2, so a stored 1 falls
                ' through to Case Else.
                Case 0 'Version 0 to 2
                    Convert_000_to_002(XMLDOM)
                Case 2 'Version 2 to 3
                    Convert_002_to_003(XMLDOM)
                Case 3 'Version 3 to 4
                    Convert_003_to_004(XMLDOM)
                Case 4 'Version 4 to 5
                    Convert_004_to_005(XMLDOM)
                Case 5 'Version 5 to 6
                    Convert_005_to_006(XMLDOM)
                Case 6 'Version 6 to 7
                    Convert_006_to_007(XMLDOM)
                Case 7 'Version 7 to 8
                    Convert_007_to_008(XMLDOM)
                Case 8 'Version 8 to 9
                    Convert_008_to_009(XMLDOM)
                Case 9 'Version 9 to 10
                    Convert_009_to_010(XMLDOM)
                Case 10 'Version 10 to 11
                    Convert_010_to_011(XMLDOM)
                Case 11 'Version 11 to 12
                    Convert_011_to_012(XMLDOM)
                Case 12 'Version 12 to 13
                    Convert_012_to_013(XMLDOM)
                Case 13 'Version 13 to 14
                    Convert_013_to_014(XMLDOM)
                Case 14 'Version 14 to 15
                    Convert_014_to_015(XMLDOM)
                Case 15 'Version 15 to 16
                    Convert_015_to_016(XMLDOM)
                Case 16 'Version 16 to 17
                    Convert_016_to_017(XMLDOM)
                Case 17 'Version 17 to 18
                    Convert_017_to_018(XMLDOM)
                Case 18 'Version 18 to 19
                    Convert_018_to_019(XMLDOM)
                Case 19 'Version 19 to 20
                    Convert_019_to_020(XMLDOM)
                Case 20 'Version 20 to 21
                    Convert_020_to_021(XMLDOM)
                Case 21 'Version 21 to 22
                    Convert_021_to_022(XMLDOM)
                Case 22 'Version 22 to 23
                    Convert_022_to_023(XMLDOM)
                Case 23 'Version 23 to 24
                    Convert_023_to_024(XMLDOM)
                Case 24 'Version 24 to 25
                    Convert_024_to_025(XMLDOM)
                Case 25 'Version 25 to 26
                    Convert_025_to_026(XMLDOM)
                Case 26 'Version 26 to 27
                    Convert_026_to_027(XMLDOM)
                Case 27 'Version 27 to 28
                    Convert_027_to_028(XMLDOM)
                Case 28 'Version 28 to 29
                    Convert_028_to_029(XMLDOM)
                Case 29 'Version 29 to 30
                    Convert_029_to_030(XMLDOM)
                Case 30 'Version 30 to 31
                    Convert_030_to_031(XMLDOM)
                Case 31 'Version 31 to 32
                    Convert_031_to_032(XMLDOM)
                Case 32 'Version 32 to 33
                    Convert_032_to_033(XMLDOM)
                Case 33 'Version 33 to 34
                    Convert_033_to_034(XMLDOM)
                Case 34 'Version 34 to 35
                    Convert_034_to_035(XMLDOM)
                Case 35 'Version 35 to 36
                    Convert_035_to_036(XMLDOM)
                ' Case Else covers any version without a step, such as 1 or a negative value. The
                ' conversion then stops with False and pXml is not rewritten, even if earlier
                ' steps already changed the in-memory document.
                Case Else
                    Return False
            End Select
            ' The version is read back from the document after every step. A step that stores no
            ' higher version, as the first one in a document without a /BelriVan root, has no way
            ' on and ends with False.
            If GetSchemaVersion(XMLDOM) <= Version Then Return False
            ' The version is read again rather than incremented, because the step from 0 lands on
            ' 2 and skips 1.
            Version = GetSchemaVersion(XMLDOM)
        End While

        ' The converted DOM is written through an XmlTextWriter into a StringWriter. The resulting
        ' text becomes the new value of the ByRef argument.
        resultString = New System.IO.StringWriter
        xmlWriter = New System.Xml.XmlTextWriter(resultString)
        XMLDOM.WriteTo(xmlWriter)
        ' This is the only assignment to pXml, so callers see either the fully converted text or
        ' their original input.
        pXml = resultString.ToString

        Return True
    End Function

#End Region

#Region "Conversion functions"

    ''' <summary>
    ''' Upgrades an unversioned document. It reshapes material thickness data into a typed list of
    ''' possible values, adds identity and description elements to window/door items and their Body,
    ''' Physics and Acustic addons, and finally creates the SchemaVersion element under the root.
    ''' </summary>
    Private Sub Convert_000_to_002(ByVal XMLDOM As Xml.XmlDocument)
        Dim XMLMainElement, XMLElem, XMLThicknessElem, XMLTempElem, XMLTempElem2, XMLNode As Xml.XmlNode
        Dim XMLNodeList As Xml.XmlNodeList
        With XMLDOM
            '# select the main node and check if it exists
            XMLMainElement = XMLDOM.SelectSingleNode("/BelriVan")

            ' A relative path from the document node selects the same nodes as the absolute path
            ' "/BelriVan/ECTMaterials/Item".
            XMLNodeList = XMLDOM.SelectNodes("BelriVan/ECTMaterials/Item")
            If Not XMLNodeList Is Nothing Then
                ' Every ECTMaterials item gets ManufactorersID and a restructured Quantity block.
                ' The window/door part further down is handled independently of this loop.
                For Each XMLNode In XMLNodeList
                    ' ManufactorersID is inserted directly before Addons. If an item has no Addons
                    ' child, SelectSingleNode gives Nothing and the element is appended as the
                    ' last child instead.
                    AddElementToXMLNode(XMLNode, "ManufactorersID", Nothing, XMLNode.SelectSingleNode("Addons"))

                    '################################################################################
                    '################# convert ECTMaterials Addons Quantity #########################
                    '################################################################################

                    XMLElem = XMLNode.SelectSingleNode("Addons/Quantity")

                    '## delete unused information from the XML file
                    DelElementFromXMLNode(XMLElem, "Height")

                    ' Each material item is expected to contain Addons/Quantity with a Thickness
                    ' child. Both results are used below without a Nothing check.
                    XMLThicknessElem = XMLElem.SelectSingleNode("Thickness")

                    '### rearrange node information
                    If Not XMLThicknessElem.SelectSingleNode("ThicknessType") Is Nothing Then _
                        DelElementFromXMLNode(XMLThicknessElem, "ThicknessType")

                    ' Type is appended with the text VALUES, so it follows whatever Thickness
                    ' children remain after the ThicknessType removal.
                    AddElementToXMLNode(XMLThicknessElem, "Type", "VALUES")

                    ' Old thickness values are copied into PossibleValues/Values, one "float" child
                    ' per value, the form the list is read in, before the old Values node is
                    ' deleted below. Reversing these two steps would lose the thickness list.
                    XMLTempElem2 = AddElementToXMLNode(AddElementToXMLNode(XMLThicknessElem, "PossibleValues"), "Values")
                    ' Reusing XMLNodeList here does not disturb the outer For Each, which keeps
                    ' enumerating the list it obtained when it started. The new
                    ' PossibleValues/Values branch does not match this old path, so freshly added
                    ' floats are never read back.
                    XMLNodeList = XMLThicknessElem.SelectNodes("Values/PossibleThickness/float")
                    ' Each float text is copied verbatim and in order. For example, three old
                    ' floats 0.1, 0.2 and 0.3 become three float children under
                    ' PossibleValues/Values in the same order.
                    If Not XMLNodeList Is Nothing Then
                        For Each XMLTempElem In XMLNodeList
                            AddElementToXMLNode(XMLTempElem2, "float", XMLTempElem.InnerText)
                        Next
                    End If
                    ' Only the old direct child "Values" of Thickness is matched. The new "Values"
                    ' sits inside PossibleValues and stays.
                    If Not XMLThicknessElem.SelectSingleNode("Values") Is Nothing Then _
                        DelElementFromXMLNode(XMLThicknessElem, "Values")

                    ' Width gets the same Type and PossibleValues shape as Thickness. Its
                    ' PossibleValues stays empty, because no values are copied into it.
                    XMLTempElem = AddElementToXMLNode(XMLElem, "Width")
                    AddElementToXMLNode(XMLTempElem, "Type", "VALUES")
                    AddElementToXMLNode(XMLTempElem, "PossibleValues")

                Next
            End If

            '################################################################################
            '################# convert ECTWindowDoors Elements #########################
            '################################################################################
            XMLNodeList = XMLDOM.SelectNodes("BelriVan/ECTWindowDoors/Item")
            If Not XMLNodeList Is Nothing Then
                For Each XMLNode In XMLNodeList
                    ' Each of the four elements is inserted immediately before DateChanged, so
                    ' they keep call order: ConstructionGroupUniqueID, Name, Info, UniqueID,
                    ' DateChanged. Without a DateChanged child, all four are appended at the end
                    ' in that same order.
                    AddElementToXMLNode(XMLNode, "ConstructionGroupUniqueID", Nothing, XMLNode.SelectSingleNode("DateChanged"))
                    AddElementToXMLNode(XMLNode, "Name", Nothing, XMLNode.SelectSingleNode("DateChanged"))
                    AddElementToXMLNode(XMLNode, "Info", Nothing, XMLNode.SelectSingleNode("DateChanged"))
                    AddElementToXMLNode(XMLNode, "UniqueID", Nothing, XMLNode.SelectSingleNode("DateChanged"))

                    '################################################################################
                    '################# convert ECTWindowDoors Addons Body ###########################
                    '################################################################################
                    XMLElem = XMLNode.SelectSingleNode("Addons/Body")

                    ' IsReferenceWindow starts as "false" and goes just before Eingabetyp_gWert.
                    ' WindowbarMaterialUniqueID likewise goes before WindowbarThickness. Each item
                    ' is expected to have Addons/Body, since XMLElem is used directly.
                    AddElementToXMLNode(XMLElem, "IsReferenceWindow", "false", XMLElem.SelectSingleNode("Eingabetyp_gWert"))
                    AddElementToXMLNode(XMLElem, "WindowbarMaterialUniqueID", Nothing, XMLElem.SelectSingleNode("WindowbarThickness"))

                    '################################################################################
                    '################# convert ECTWindowDoors Addons Physics ########################
                    '################################################################################
                    XMLElem = XMLNode.SelectSingleNode("Addons/Physics")
                    ' Both new Physics children go before g, giving ThermalBridge_Description,
                    ' u_Info, g. Convert_002_to_003 later inserts two more thermal-bridge elements
                    ' in front of ThermalBridge_Description.
                    AddElementToXMLNode(XMLElem, "ThermalBridge_Description", Nothing, XMLElem.SelectSingleNode("g"))
                    AddElementToXMLNode(XMLElem, "u_Info", Nothing, XMLElem.SelectSingleNode("g"))

                    '################################################################################
                    '################# convert ECTWindowDoors Addons Acustic ########################
                    '################################################################################
                    XMLElem = XMLNode.SelectSingleNode("Addons/Acustic")
                    ' R_Info is appended to Acustic with no text. Every item is expected to have
                    ' Addons/Acustic.
                    AddElementToXMLNode(XMLElem, "R_Info")
                Next
            End If

            '################################################################################
            '################# Set SchemaVersion to version 2#######################
            '################################################################################
            If Not XMLMainElement Is Nothing Then
                ' SetSchemaVersion selects this element and sets its text, so the element must
                ' exist first. Creating it only when the root exists means SetSchemaVersion is
                ' never called on a document that lacks it.
                AddElementToXMLNode(XMLMainElement, "SchemaVersion")
                SetSchemaVersion(XMLDOM, 2)
            End If
        End With
    End Sub
    ''' <summary>
    ''' Adds thermal-bridge selection fields to every window/door Physics node and deletes four
    ''' children that later schemas drop. Reaching this step implies /BelriVan/SchemaVersion exists,
    ''' because a missing node reads as 0, so the final SetSchemaVersion needs no guard.
    ''' </summary>
    Private Sub Convert_002_to_003(ByVal XMLDOM As Xml.XmlDocument)
        Dim XMLElem As Xml.XmlNode
        Dim XMLNodeList As Xml.XmlNodeList
        With XMLDOM
            '##########################################################
            '###### add thermal bridge settings to window physics #####
            '###### and remove obsolete nodes                     #####
            '##########################################################
            XMLNodeList = XMLDOM.SelectNodes("/BelriVan/ECTWindowDoors/Item/Addons/Physics")
            If Not XMLNodeList Is Nothing Then
                For Each XMLElem In XMLNodeList
                    ' Both go before ThermalBridge_Description, which Convert_000_to_002 placed
                    ' before u_Info. The resulting order is ThermalBridge_FreeInput ("false"),
                    ' ThermalBridge_UniqueID, ThermalBridge_Description, u_Info, g.
                    AddElementToXMLNode(XMLElem, "ThermalBridge_FreeInput", "false", XMLElem.SelectSingleNode("ThermalBridge_Description"))
                    AddElementToXMLNode(XMLElem, "ThermalBridge_UniqueID", "", XMLElem.SelectSingleNode("ThermalBridge_Description"))

                    ' Each delete removes only the first child with that name and does nothing
                    ' when it is absent, so Physics nodes that never had these children pass
                    ' unchanged.
                    DelElementFromXMLNode(XMLElem, "ThermalbridgeIBetweenFramAndGlasType")
                    DelElementFromXMLNode(XMLElem, "wbNormTabTyp")
                    DelElementFromXMLNode(XMLElem, "dichtheitNach")
                    DelElementFromXMLNode(XMLElem, "dichtheit")

                Next
            End If

            '##############################################################
            '###### set schema version number to actual version number#####
            '##############################################################
            SetSchemaVersion(XMLDOM, 3)
        End With
    End Sub
    ''' <summary>
    ''' Gives each geometry zone three room dimensions set to "0", appended after the zone's
    ''' existing children. The path still uses ECTGeometryZones. Convert_010_to_011 renames that
    ''' container later, so this step must run before it.
    ''' </summary>
    Private Sub Convert_003_to_004(ByVal XMLDOM As Xml.XmlDocument)
        Dim XMLElem As Xml.XmlNode
        Dim XMLNodeList As Xml.XmlNodeList
        With XMLDOM
            '##########################################################
            '###### Add RoomHeight, RoomLength, RoomWidth #########
            '##########################################################
            XMLNodeList = XMLDOM.SelectNodes("/BelriVan/ECTGeometries/Item/ECTGeometryZones/Item")
            If Not XMLNodeList Is Nothing Then ' old documents may contain no item here
                For Each XMLElem In XMLNodeList
                    ' The three dimensions are appended in the order RoomLength, RoomWidth,
                    ' RoomHeight, each as the last child at the moment it is added.
                    AddElementToXMLNode(XMLElem, "RoomLength", "0")
                    AddElementToXMLNode(XMLElem, "RoomWidth", "0")
                    AddElementToXMLNode(XMLElem, "RoomHeight", "0")
                Next
            End If

            '##############################################################
            '###### set schema version number to actual version number#####
            '##############################################################
            SetSchemaVersion(XMLDOM, 4)
        End With
    End Sub
    ''' <summary>
    ''' Creates the project data block with Name, Postcode and Town set to no text and a creation
    ''' time stamp. Convert_005_to_006 then extends this same element.
    ''' </summary>
    Private Sub Convert_004_to_005(ByVal XMLDOM As Xml.XmlDocument)
        Dim XMLMainElement, XMLElem As Xml.XmlNode
        With XMLDOM

            '# select the main node for checking if it exists
            XMLMainElement = XMLDOM.SelectSingleNode("/BelriVan")

            '# if Main Element exists...
            If Not XMLMainElement Is Nothing Then

                '# add ECTProjectData element node
                XMLElem = AddElementToXMLNode(XMLMainElement, "ECTProjectData", , XMLMainElement.SelectSingleNode("SchemaVersion"))
                AddElementToXMLNode(XMLElem, "Name", "")
                AddElementToXMLNode(XMLElem, "Postcode", "")
                AddElementToXMLNode(XMLElem, "Town", "")
                ' Format with "s" writes the current local time in the sortable pattern, with date
                ' and time joined by T and no time-zone offset.
                AddElementToXMLNode(XMLElem, "DateCreated", Format(Now, "s"))

            End If

            '##############################################################
            '###### set schema version number to actual version number#####
            '##############################################################
            SetSchemaVersion(XMLDOM, 5)
        End With
    End Sub
    ''' <summary>
    ''' Adds theta_e and theta_m_e, both "0", to ECTProjectData. That element exists only if
    ''' Convert_004_to_005 found a root. Without it nothing is added, but the version still moves to
    ''' 6.
    ''' </summary>
    Private Sub Convert_005_to_006(ByVal XMLDOM As Xml.XmlDocument)
        Dim XMLElem As Xml.XmlNode
        With XMLDOM

            '# select ProjectData node
            XMLElem = XMLDOM.SelectSingleNode("/BelriVan/ECTProjectData")

            If Not XMLElem Is Nothing Then
                AddElementToXMLNode(XMLElem, "theta_e", "0")
                AddElementToXMLNode(XMLElem, "theta_m_e", "0")
            End If

            '##############################################################
            '###### set schema version number to actual version number#####
            '##############################################################
            SetSchemaVersion(XMLDOM, 6)
        End With
    End Sub
    ''' <summary>
    ''' RoomArea and RoomHeightMiddleAboveGround are appended to each zone, both "0".
    ''' Convert_020_to_021 later places BruttoFloorAreaReduction right after
    ''' RoomHeightMiddleAboveGround.
    ''' </summary>
    Private Sub Convert_006_to_007(ByVal XMLDOM As Xml.XmlDocument)
        Dim XMLElem As Xml.XmlNode
        Dim XMLNodeList As Xml.XmlNodeList
        With XMLDOM
            '##########################################################
            '###### Add RoomArea #########
            '##########################################################
            XMLNodeList = XMLDOM.SelectNodes("/BelriVan/ECTGeometries/Item/ECTGeometryZones/Item")
            If Not XMLNodeList Is Nothing Then ' old documents may contain no item here
                For Each XMLElem In XMLNodeList
                    AddElementToXMLNode(XMLElem, "RoomArea", "0")
                    AddElementToXMLNode(XMLElem, "RoomHeightMiddleAboveGround", "0")
                Next
            End If

            '##############################################################
            '###### set schema version number to actual version number#####
            '##############################################################
            SetSchemaVersion(XMLDOM, 7)
        End With
    End Sub
    ''' <summary>
    ''' Adds Name, UniqueID and GenericParameters to geometries, GenericParameters to their zones,
    ''' volumes and area window bodies, and bounding dimensions plus ShapePicture to areas.
    ''' Everything is appended at the end of its parent. The five selections touch different node
    ''' sets, so their order inside this step does not change the result.
    ''' </summary>
    Private Sub Convert_007_to_008(ByVal XMLDOM As Xml.XmlDocument)
        Dim XMLElem, XMLNode As Xml.XmlNode
        Dim XMLNodeList As Xml.XmlNodeList
        With XMLDOM
            '##########################################################
            '###### Add Name, Uniqueid #########
            '##########################################################
            XMLNodeList = XMLDOM.SelectNodes("/BelriVan/ECTGeometries/Item")
            If Not XMLNodeList Is Nothing Then ' old documents may contain no item here
                For Each XMLElem In XMLNodeList
                    AddElementToXMLNode(XMLElem, "Name", "")
                    AddElementToXMLNode(XMLElem, "UniqueID", "")
                    AddElementToXMLNode(XMLElem, "GenericParameters", "")
                Next
            End If

            '##########################################################
            '###### Add GenericParameters #########
            '##########################################################
            XMLNodeList = XMLDOM.SelectNodes("/BelriVan/ECTGeometries/Item/ECTGeometryZones/Item")
            If Not XMLNodeList Is Nothing Then ' old documents may contain no item here
                For Each XMLElem In XMLNodeList
                    AddElementToXMLNode(XMLElem, "GenericParameters", "")
                Next
            End If

            '##########################################################
            '###### Add GenericParameters #########
            '##########################################################
            XMLNodeList = XMLDOM.SelectNodes("/BelriVan/ECTGeometries/Item/ECTGeometryZones/Item/Volumes/Item")
            If Not XMLNodeList Is Nothing Then ' old documents may contain no item here
                For Each XMLElem In XMLNodeList
                    AddElementToXMLNode(XMLElem, "GenericParameters", "")
                Next
            End If

            '##########################################################
            '###### Add Boundingdim #########
            '##########################################################
            XMLNodeList = XMLDOM.SelectNodes("/BelriVan/ECTGeometries/Item/ECTGeometryAreas/Item")
            If Not XMLNodeList Is Nothing Then ' old documents may contain no item here
                For Each XMLElem In XMLNodeList
                    ' Both bounding dimensions start at "0", while GenericParameters and
                    ' ShapePicture are added with no content.
                    AddElementToXMLNode(XMLElem, "BoundingDim1", "0")
                    AddElementToXMLNode(XMLElem, "BoundingDim2", "0")
                    AddElementToXMLNode(XMLElem, "GenericParameters", "")
                    AddElementToXMLNode(XMLElem, "ShapePicture", "")
                Next
            End If

            '##########################################################
            '###### Add GenericParameters #########
            '##########################################################
            XMLNodeList = XMLDOM.SelectNodes("/BelriVan/ECTGeometries/Item/ECTGeometryAreas/Item/WindowsDoors/Item/Addons/Body")
            If Not XMLNodeList Is Nothing Then ' old documents may contain no item here
                For Each XMLNode In XMLNodeList
                    AddElementToXMLNode(XMLNode, "GenericParameters", "")
                Next
            End If

            '##############################################################
            '###### set schema version number to actual version number#####
            '##############################################################
            SetSchemaVersion(XMLDOM, 8)
        End With
    End Sub
    ''' <summary>
    ''' The relative path, like the one in Convert_000_to_002, starts from the document node and
    ''' selects the same items as /BelriVan/ECTWindowDoors/Item. ReferenceWindowDoorUniqueID is
    ''' appended with no reference id.
    ''' </summary>
    Private Sub Convert_008_to_009(ByVal XMLDOM As Xml.XmlDocument)
        Dim XMLElem As Xml.XmlNode
        Dim XMLNodeList As Xml.XmlNodeList
        With XMLDOM
            '##########################################################
            '###### (ECTWindowDoors) Add ReferenceWindowDoorUniqueID #########
            '##########################################################
            XMLNodeList = XMLDOM.SelectNodes("BelriVan/ECTWindowDoors/Item")
            If Not XMLNodeList Is Nothing Then
                For Each XMLElem In XMLNodeList
                    AddElementToXMLNode(XMLElem, "ReferenceWindowDoorUniqueID", "")
                Next
            End If

            '##############################################################
            '###### set schema version number to actual version number#####
            '##############################################################
            SetSchemaVersion(XMLDOM, 9)
        End With
    End Sub
    ''' <summary>
    ''' Marks every zone as an interior zone and gives it a Heated flag of "false", placed before
    ''' Temperature or appended last when Temperature is missing.
    ''' </summary>
    Private Sub Convert_009_to_010(ByVal XMLDOM As Xml.XmlDocument)
        Dim XMLElem As Xml.XmlNode
        Dim XMLNodeList As Xml.XmlNodeList
        With XMLDOM
            '##########################################################
            '###### Inside Zones Gets Type "Interior" #########
            '##########################################################
            XMLNodeList = XMLDOM.SelectNodes("/BelriVan/ECTGeometries/Item/ECTGeometryZones/Item")
            If Not XMLNodeList Is Nothing Then
                For Each XMLElem In XMLNodeList
                    AddElementToXMLNode(XMLElem, "Heated", "false", XMLElem.SelectSingleNode("Temperature"))
                    ' An existing Type is overwritten rather than duplicated, so a zone whose Type
                    ' read "Exterior" also ends up with "Interior". If there are several Type
                    ' children, only the first is changed.
                    If XMLElem.SelectSingleNode("Type") Is Nothing Then
                        AddElementToXMLNode(XMLElem, "Type", "Interior")
                    Else
                        SetXMLNodeValue(XMLElem.SelectSingleNode("Type"), "Interior")
                    End If
                Next
            End If

            '##############################################################
            '###### set schema version number to actual version number#####
            '##############################################################
            SetSchemaVersion(XMLDOM, 10)
        End With
    End Sub
    ''' <summary>
    ''' Renames five element kinds through RenameXMLNode; each gets a new element with the new name
    ''' in the same position. The first rename turns the zone container into ECTGeometryUnits, the
    ''' path that Convert_013_to_014, Convert_017_to_018, Convert_020_to_021 and Convert_030_to_031
    ''' select afterwards. ECTGeometryAreas itself keeps its name.
    ''' </summary>
    Private Sub Convert_010_to_011(ByVal XMLDOM As Xml.XmlDocument)
        With XMLDOM
            '##################################################
            '### rename ECTGeometryZones to ECTGeometryUnits###
            '##################################################
            RenameXMLNode(XMLDOM, "/BelriVan/ECTGeometries/Item", "ECTGeometryZones", "ECTGeometryUnits")

            '##########################################################
            '###### rename Zone1UniqueID to GeometryUnit1UniqueID #########
            '##########################################################
            RenameXMLNode(XMLDOM, "/BelriVan/ECTGeometries/Item/ECTGeometryAreas/Item", "Zone1UniqueID", "ECTGeometryUnit1UniqueID")

            '##########################################################
            '###### rename Zone2UniqueID to GeometryUnit2UniqueID #########
            '##########################################################
            RenameXMLNode(XMLDOM, "/BelriVan/ECTGeometries/Item/ECTGeometryAreas/Item", "Zone2UniqueID", "ECTGeometryUnit2UniqueID")

            '##########################################################
            '###### rename ConstructionUniqueID to ECTConstructionUniqueID #########
            '##########################################################
            RenameXMLNode(XMLDOM, "/BelriVan/ECTGeometries/Item/ECTGeometryAreas/Item", "ConstructionUniqueID", "ECTConstructionUniqueID")

            '##########################################################
            '###### rename WindowDoorUniqueID to ECTWindowDoorUniqueID #########
            '##########################################################
            RenameXMLNode(XMLDOM, "/BelriVan/ECTGeometries/Item/ECTGeometryAreas/Item/WindowsDoors/Item", "WindowDoorUniqueID", "ECTWindowDoorUniqueID")

            '##############################################################
            '###### set schema version number to actual version number#####
            '##############################################################
            SetSchemaVersion(XMLDOM, 11)
        End With
    End Sub
    ''' <summary>
    ''' BuildingYear is appended to every geometry item with the value "0".
    ''' </summary>
    Private Sub Convert_011_to_012(ByVal XMLDOM As Xml.XmlDocument)
        Dim XMLElem As Xml.XmlNode
        Dim XMLNodeList As Xml.XmlNodeList
        With XMLDOM
            '##########################################################
            '###### add Baujahr Gebäude in ECTGeometries/Item #########
            '##########################################################
            XMLNodeList = XMLDOM.SelectNodes("/BelriVan/ECTGeometries/Item")
            If Not XMLNodeList Is Nothing Then ' old documents may contain no item here
                For Each XMLElem In XMLNodeList
                    AddElementToXMLNode(XMLElem, "BuildingYear", "0")
                Next
            End If

            '##############################################################
            '###### set schema version number to actual version number#####
            '##############################################################
            SetSchemaVersion(XMLDOM, 12)
        End With
    End Sub
    ''' <summary>
    ''' Each material of a window/door body receives Usage "UNDEF", appended after its existing
    ''' children.
    ''' </summary>
    Private Sub Convert_012_to_013(ByVal XMLDOM As Xml.XmlDocument)
        Dim XMLElem As Xml.XmlNode
        Dim XMLNodeList As Xml.XmlNodeList
        With XMLDOM
            '##########################################################
            '###### Add Usage (Undefined for Construction/Materials===
            '###### in ECTWindowDoors group
            '##########################################################
            XMLNodeList = XMLDOM.SelectNodes("/BelriVan/ECTWindowDoors/Item/Addons/Body/Materials/Item")
            If Not XMLNodeList Is Nothing Then ' old documents may contain no item here
                For Each XMLElem In XMLNodeList
                    AddElementToXMLNode(XMLElem, "Usage", "UNDEF")
                Next
            End If

            '##############################################################
            '###### set schema version number to actual version number#####
            '##############################################################
            SetSchemaVersion(XMLDOM, 13)
        End With
    End Sub
    ''' <summary>
    ''' Adds an empty ThermalBridges container to each geometry unit. Convert_030_to_031 later works
    ''' on the Item children found under this container.
    ''' </summary>
    Private Sub Convert_013_to_014(ByVal XMLDOM As Xml.XmlDocument)
        Dim XMLElem As Xml.XmlNode
        Dim XMLNodeList As Xml.XmlNodeList
        With XMLDOM
            '##########################################################
            '###### Add Wärmebrücken zu ECTGeometries/Item/ECTGeometryUnits/Item/ThermalBridges===
            '##########################################################
            XMLNodeList = XMLDOM.SelectNodes("/BelriVan/ECTGeometries/Item/ECTGeometryUnits/Item")
            If Not XMLNodeList Is Nothing Then ' old documents may contain no item here
                For Each XMLElem In XMLNodeList
                    AddElementToXMLNode(XMLElem, "ThermalBridges")
                Next
            End If

            '##############################################################
            '###### set schema version number to actual version number#####
            '##############################################################
            SetSchemaVersion(XMLDOM, 14)
        End With
    End Sub
    ''' <summary>
    ''' R is appended as "0" to every construction's Physics. Convert_034_to_035 later overwrites it
    ''' for constructions whose InputType is UWERT.
    ''' </summary>
    Private Sub Convert_014_to_015(ByVal XMLDOM As Xml.XmlDocument)
        Dim XMLElem As Xml.XmlNode
        Dim XMLNodeList As Xml.XmlNodeList
        With XMLDOM
            '##########################################################
            '###### Add R-Wert zu ECTConstruction/Addons/Physics
            '##########################################################
            XMLNodeList = XMLDOM.SelectNodes("/BelriVan/ECTConstructions/Item/Addons/Physics")
            If Not XMLNodeList Is Nothing Then ' old documents may contain no item here
                For Each XMLElem In XMLNodeList
                    AddElementToXMLNode(XMLElem, "R", "0")
                Next
            End If

            '##############################################################
            '###### set schema version number to actual version number#####
            '##############################################################
            SetSchemaVersion(XMLDOM, 15)
        End With
    End Sub
    ''' <summary>
    ''' RollDoorOrSectionalDoor is appended as "false" to every window/door Body.
    ''' </summary>
    Private Sub Convert_015_to_016(ByVal XMLDOM As Xml.XmlDocument)
        Dim XMLElem As Xml.XmlNode
        Dim XMLNodeList As Xml.XmlNodeList
        With XMLDOM
            '##########################################################
            '###### Add RollDoorOrSectionalDoor zu ECTWindowDoors/Item/Addons/Body===
            '##########################################################
            XMLNodeList = XMLDOM.SelectNodes("/BelriVan/ECTWindowDoors/Item/Addons/Body")
            If Not XMLNodeList Is Nothing Then ' old documents may contain no item here
                For Each XMLElem In XMLNodeList
                    AddElementToXMLNode(XMLElem, "RollDoorOrSectionalDoor", "false")
                Next
            End If

            '##############################################################
            '###### set schema version number to actual version number#####
            '##############################################################
            SetSchemaVersion(XMLDOM, 16)
        End With
    End Sub
    ''' <summary>
    ''' CreateUniqueID is called separately for each window placement and each BruttoArea item, and
    ''' its result is stored as that element's UniqueID. Convert_021_to_022 later anchors
    ''' U_Anforderung right after the window placement's UniqueID.
    ''' </summary>
    Private Sub Convert_016_to_017(ByVal XMLDOM As Xml.XmlDocument)
        Dim XMLElem As Xml.XmlNode
        Dim XMLNodeList As Xml.XmlNodeList
        With XMLDOM
            '##########################################################
            '###### Add UniqueID to Windowsdoors
            '##########################################################
            XMLNodeList = XMLDOM.SelectNodes("/BelriVan/ECTGeometries/Item/ECTGeometryAreas/Item/WindowsDoors/Item")
            If Not XMLNodeList Is Nothing Then ' old documents may contain no item here
                For Each XMLElem In XMLNodeList
                    AddElementToXMLNode(XMLElem, "UniqueID", Utilities.CreateUniqueID)
                Next
            End If

            '##########################################################
            '###### Add UniqueID to Brutto Areas
            '##########################################################
            XMLNodeList = XMLDOM.SelectNodes("/BelriVan/ECTGeometries/Item/ECTGeometryAreas/Item/BruttoArea/Item")
            If Not XMLNodeList Is Nothing Then ' old documents may contain no item here
                For Each XMLElem In XMLNodeList
                    AddElementToXMLNode(XMLElem, "UniqueID", Utilities.CreateUniqueID)
                Next
            End If

            '##############################################################
            '###### set schema version number to actual version number#####
            '##############################################################
            SetSchemaVersion(XMLDOM, 17)
        End With
    End Sub
    ''' <summary>
    ''' Turns the textual sign of brutto areas and unit volumes into a numeric factor, using the
    ''' same rule for both paths.
    ''' </summary>
    Private Sub Convert_017_to_018(ByVal XMLDOM As Xml.XmlDocument)
        Dim XMLElem As Xml.XmlNode
        Dim XMLNodeList As Xml.XmlNodeList
        With XMLDOM
            '##########################################################
            '###### Change ECTGeometries/Item/ECTGeometryAreas/Item/BruttoArea/Item/Sign
            '##########################################################
            XMLNodeList = XMLDOM.SelectNodes("/BelriVan/ECTGeometries/Item/ECTGeometryAreas/Item/BruttoArea/Item/Sign")
            If Not XMLNodeList Is Nothing Then ' old documents may contain no item here
                For Each XMLElem In XMLNodeList
                    ' Only the exact text "-" becomes "-1". Every other text, such as "+" or an
                    ' empty Sign, becomes "1".
                    If XMLElem.InnerText = "-" Then
                        XMLElem.InnerText = "-1"
                    Else
                        XMLElem.InnerText = "1"
                    End If
                Next
            End If

            '##########################################################
            '###### Change ECTGeometries/Item/ECTGeometryUnits/Item/Volumes/Item/Sign
            '##########################################################
            XMLNodeList = XMLDOM.SelectNodes("/BelriVan/ECTGeometries/Item/ECTGeometryUnits/Item/Volumes/Item/Sign")
            If Not XMLNodeList Is Nothing Then ' old documents may contain no item here
                For Each XMLElem In XMLNodeList
                    If XMLElem.InnerText = "-" Then
                        XMLElem.InnerText = "-1"
                    Else
                        XMLElem.InnerText = "1"
                    End If
                Next
            End If

            '##############################################################
            '###### set schema version number to actual version number#####
            '##############################################################
            SetSchemaVersion(XMLDOM, 18)
        End With
    End Sub
    ''' <summary>
    ''' ManufactorerName is appended to every material item. It is separate from the ManufactorersID
    ''' element that Convert_000_to_002 placed before Addons.
    ''' </summary>
    Private Sub Convert_018_to_019(ByVal XMLDOM As Xml.XmlDocument)
        Dim XMLElem As Xml.XmlNode
        Dim XMLNodeList As Xml.XmlNodeList
        With XMLDOM
            '##########################################################
            '###### Add node ManufactorerName to /BelriVan/ECTMaterials/Item ###
            '##########################################################
            XMLNodeList = XMLDOM.SelectNodes("/BelriVan/ECTMaterials/Item")
            If Not XMLNodeList Is Nothing Then ' old documents may contain no item here
                For Each XMLElem In XMLNodeList
                    AddElementToXMLNode(XMLElem, "ManufactorerName", "")
                Next
            End If

            '##############################################################
            '###### set schema version number to actual version number#####
            '##############################################################
            SetSchemaVersion(XMLDOM, 19)
        End With
    End Sub
    ''' <summary>
    ''' Adds a CalcOI3 setting to every layer of every construction.
    ''' </summary>
    Private Sub Convert_019_to_020(ByVal XMLDOM As Xml.XmlDocument)
        Dim XMLElem As Xml.XmlNode
        Dim XMLNodeList As Xml.XmlNodeList
        With XMLDOM
            '##########################################################
            '###### Add CalcOI3 to every constructions layer
            '##########################################################
            XMLNodeList = XMLDOM.SelectNodes("/BelriVan/ECTConstructions/Item/Addons/Layers/Item")
            If Not XMLNodeList Is Nothing Then ' old documents may contain no item here
                For Each XMLElem In XMLNodeList
                    ' ToString on the enum value writes the member name,
                    ' FLEX_CHECKBOX_STATE_CHECKED, not its numeric value.
                    AddElementToXMLNode(XMLElem, "CalcOI3", ENUMCalcThermicType.FLEX_CHECKBOX_STATE_CHECKED.ToString)
                Next
            End If

            '##############################################################
            '###### set schema version number to actual version number#####
            '##############################################################
            SetSchemaVersion(XMLDOM, 20)
        End With
    End Sub
    ''' <summary>
    ''' Places BruttoFloorAreaReduction, valued "0", directly after RoomHeightMiddleAboveGround in
    ''' each geometry unit.
    ''' </summary>
    Private Sub Convert_020_to_021(ByVal XMLDOM As Xml.XmlDocument)
        Dim XMLElem, XMLRefElem As Xml.XmlNode
        Dim XMLNodeList As Xml.XmlNodeList
        With XMLDOM
            XMLRefElem = Nothing
            '####################################################################################
            '###### Add node BruttoFloorAreaReduction to /BelriVan/ECTGeometries/Item/ECTGeometryUnits/Item ###
            '####################################################################################
            XMLNodeList = XMLDOM.SelectNodes("/BelriVan/ECTGeometries/Item/ECTGeometryUnits/Item")
            If Not XMLNodeList Is Nothing Then ' old documents may contain no item here
                For Each XMLElem In XMLNodeList
                    ' RoomHeightMiddleAboveGround was added by Convert_006_to_007. When a unit
                    ' lacks it, the reference is Nothing and the new element is appended as the
                    ' last child.
                    XMLRefElem = XMLElem.SelectSingleNode("RoomHeightMiddleAboveGround")
                    AddElementToXMLNodeAfter(XMLElem, "BruttoFloorAreaReduction", XMLRefElem, "0")
                Next
            End If

            '##############################################################
            '###### set schema version number to actual version number#####
            '##############################################################
            SetSchemaVersion(XMLDOM, 21)
        End With
    End Sub
    ''' <summary>
    ''' Adds U-value requirement fields to each window placement and a u_1_23_x_1_48 value to every
    ''' window/door Physics block.
    ''' </summary>
    Private Sub Convert_021_to_022(ByVal XMLDOM As Xml.XmlDocument)
        Dim XMLElem, XMLRefElem As Xml.XmlNode
        Dim XMLNodeList As Xml.XmlNodeList
        With XMLDOM
            XMLRefElem = Nothing
            '####################################################################################
            '###### Add node U_Anforderung to /BelriVan/ECTGeometries/Item/ECTGeometryAreas/Item/WindowsDoors/Item ###
            '####################################################################################
            XMLNodeList = XMLDOM.SelectNodes("/BelriVan/ECTGeometries/Item/ECTGeometryAreas/Item/WindowsDoors/Item")
            If Not XMLNodeList Is Nothing Then ' old documents may contain no item here
                For Each XMLElem In XMLNodeList
                    XMLRefElem = XMLElem.SelectSingleNode("UniqueID")
                    AddElementToXMLNodeAfter(XMLElem, "U_Anforderung", XMLRefElem, "0")

                    ' U_Anforderung is selected again to anchor U_erfuellt, so the three end up as
                    ' UniqueID, U_Anforderung ("0"), U_erfuellt ("false").
                    XMLRefElem = XMLElem.SelectSingleNode("U_Anforderung")
                    AddElementToXMLNodeAfter(XMLElem, "U_erfuellt", XMLRefElem, "false")
                Next
            End If

            '################################################################################################
            '###### Add node u_1_23_x_1_48 to /BelriVan/ECTWindowDoors/Item/Addons/Physics ###
            '################################################################################################
            XMLNodeList = XMLDOM.SelectNodes("/BelriVan/ECTWindowDoors/Item/Addons/Physics")
            If Not XMLNodeList Is Nothing Then ' old documents may contain no item here
                For Each XMLElem In XMLNodeList
                    ' u_1_23_x_1_48 ("0") goes directly after g. If g is missing, it is appended
                    ' as the last child of Physics.
                    XMLRefElem = XMLElem.SelectSingleNode("g")
                    AddElementToXMLNodeAfter(XMLElem, "u_1_23_x_1_48", XMLRefElem, "0")
                Next
            End If

            '##############################################################
            '###### set schema version number to actual version number#####
            '##############################################################
            SetSchemaVersion(XMLDOM, 22)
        End With
    End Sub
    ''' <summary>
    ''' Renames Addon children of ECTWindowDoors to Item, so that every later step selecting
    ''' /BelriVan/ECTWindowDoors/Item also reaches these entries.
    ''' </summary>
    Private Sub Convert_022_to_023(ByVal XMLDOM As Xml.XmlDocument)
        Dim XMLRefElem As Xml.XmlNode
        Dim XMLNodeList As Xml.XmlNodeList
        With XMLDOM
            XMLRefElem = Nothing

            '########################################################################
            '###### rename Addon to Item in /BelriVan/ECTWindowDoors ###
            '########################################################################
            XMLNodeList = XMLDOM.SelectNodes("/BelriVan/ECTWindowDoors/Addon")
            ' The rename runs inside this check. RenameXMLNode does no renaming when no Addon
            ' child matches.
            If Not XMLNodeList Is Nothing Then ' old documents may contain no item here
                RenameXMLNode(XMLDOM, "/BelriVan/ECTWindowDoors", "Addon", "Item")
            End If

            '##############################################################
            '###### set schema version number to actual version number#####
            '##############################################################
            SetSchemaVersion(XMLDOM, 23)
        End With
    End Sub
    ''' <summary>
    ''' Adds renovation fields to construction Addons and window/door Addons, each positioned after
    ''' a named sibling.
    ''' </summary>
    Private Sub Convert_023_to_024(ByVal XMLDOM As Xml.XmlDocument)
        Dim XMLElem, XMLRefElem As Xml.XmlNode
        Dim XMLNodeList As Xml.XmlNodeList
        With XMLDOM
            XMLRefElem = Nothing
            '####################################################################################
            '###### Add RenovatedForInputTypeDirect to /BelriVan/ECTConstructions/Item/Addons ###
            '####################################################################################
            XMLNodeList = XMLDOM.SelectNodes("/BelriVan/ECTConstructions/Item/Addons")
            If Not XMLNodeList Is Nothing Then ' old documents may contain no item here
                For Each XMLElem In XMLNodeList
                    ' RenovatedForInputTypeDirect ("false") goes after
                    ' WeaklyVentilatedAirLayerConfinementDone. The window loop below puts
                    ' WindowDoorRenovationType ("none") after Acustic. A missing anchor means the
                    ' element is appended as the last child.
                    XMLRefElem = XMLElem.SelectSingleNode("WeaklyVentilatedAirLayerConfinementDone")
                    AddElementToXMLNodeAfter(XMLElem, "RenovatedForInputTypeDirect", XMLRefElem, "false")
                Next
            End If

            '####################################################################################
            '###### Add WindowDoorRenovationType to /BelriVan/ECTWindowDoors/Item/Addons ###
            '####################################################################################
            XMLNodeList = XMLDOM.SelectNodes("/BelriVan/ECTWindowDoors/Item/Addons")
            If Not XMLNodeList Is Nothing Then ' old documents may contain no item here
                For Each XMLElem In XMLNodeList
                    XMLRefElem = XMLElem.SelectSingleNode("Acustic")
                    AddElementToXMLNodeAfter(XMLElem, "WindowDoorRenovationType", XMLRefElem, "none")
                Next
            End If

            '##############################################################
            '###### set schema version number to actual version number#####
            '##############################################################
            SetSchemaVersion(XMLDOM, 24)
        End With
    End Sub
    ''' <summary>
    ''' Only materials that already have an OekoBaustoffe addon are touched. OekoBsName is added
    ''' with no text and OekoBsDensity with "0".
    ''' </summary>
    Private Sub Convert_024_to_025(ByVal XMLDOM As Xml.XmlDocument)
        Dim XMLElem, XMLRefElem As Xml.XmlNode
        Dim XMLNodeList As Xml.XmlNodeList
        With XMLDOM
            XMLRefElem = Nothing
            '####################################################################################
            '###### Add OekoBsName, OekoBsDensity to /BelriVan/ECTMaterials/Item/Addons/OekoBaustoffe ###
            '####################################################################################
            XMLNodeList = XMLDOM.SelectNodes("/BelriVan/ECTMaterials/Item/Addons/OekoBaustoffe")
            If Not XMLNodeList Is Nothing Then ' old documents may contain no item here
                For Each XMLElem In XMLNodeList
                    AddElementToXMLNode(XMLElem, "OekoBsName")
                    AddElementToXMLNode(XMLElem, "OekoBsDensity", "0")
                Next
            End If

            '##############################################################
            '###### set schema version number to actual version number#####
            '##############################################################
            SetSchemaVersion(XMLDOM, 25)
        End With
    End Sub
    ''' <summary>
    ''' Adds the IncludedInBGF flag to geometry areas, a ShadowSettings block to each window
    ''' placement, and timestamps plus a manufacturer id to OekoBaustoffe material data.
    ''' </summary>
    Private Sub Convert_025_to_026(ByVal XMLDOM As Xml.XmlDocument)
        Dim XMLElem, XMLRefElem, XMLTempElem As Xml.XmlNode
        Dim XMLNodeList As Xml.XmlNodeList
        Dim tmpString As String
        With XMLDOM
            XMLRefElem = Nothing
            tmpString = ""
            '####################################################################################
            '###### Add IsBGF Flag in ECTGeometries > ECTGeometryAreas
            '####################################################################################
            XMLNodeList = XMLDOM.SelectNodes("/BelriVan/ECTGeometries/Item/ECTGeometryAreas/Item")
            If Not XMLNodeList Is Nothing Then
                For Each XMLElem In XMLNodeList 'Wird für JEDE Fläche ausgeführt, die in der Datenbank liegt
                    ' IncludedInBGF ("false") follows NeighbourUnitName. Convert_029_to_030 later
                    ' uses IncludedInBGF as the anchor for its own chain of area fields.
                    XMLRefElem = XMLElem.SelectSingleNode("NeighbourUnitName")
                    AddElementToXMLNodeAfter(XMLElem, "IncludedInBGF", XMLRefElem, "false")
                Next
            End If

            '####################################################################################
            '###### Add Shadow Setting Flag in ECTGeometries > ECTGeometryAreas > WindowDoors
            '####################################################################################
            XMLNodeList = XMLDOM.SelectNodes("/BelriVan/ECTGeometries/Item/ECTGeometryAreas/Item/WindowsDoors/Item")
            If Not XMLNodeList Is Nothing Then
                For Each XMLElem In XMLNodeList 'Wird für JEDES Fensteritem ausgeführt, das in der Datenbank liegt
                    XMLRefElem = XMLElem.SelectSingleNode("U_erfuellt")

                    ' ShadowSettings goes after U_erfuellt from Convert_021_to_022. It receives
                    ' five children in append order: InputType "Detailed", then the three angles
                    ' and DirectInput_F_s at "0". Convert_027_to_028 renames DirectInput_F_s, and
                    ' Convert_028_to_029 rounds the three angles.
                    XMLTempElem = AddElementToXMLNodeAfter(XMLElem, "ShadowSettings", XMLRefElem)

                    'Input Type
                    AddElementToXMLNode(XMLTempElem, "InputType", "Detailed")

                    'Variablen setzen: Horizontwinkel, Überhang, Seitenabstand, direkte Eingabe
                    AddElementToXMLNode(XMLTempElem, "HorizontalAngel", "0")
                    AddElementToXMLNode(XMLTempElem, "OverhangAngel", "0")
                    AddElementToXMLNode(XMLTempElem, "SideAngel", "0")
                    AddElementToXMLNode(XMLTempElem, "DirectInput_F_s", "0")
                Next
            End If
            '####################################################################################
            '###### Add OekoBsDateCreated, OekoBsDateChanged, OekoBsManufactorersID
            '####################################################################################
            XMLNodeList = XMLDOM.SelectNodes("/BelriVan/ECTMaterials/Item/Addons/OekoBaustoffe")
            If Not XMLNodeList Is Nothing Then
                For Each XMLElem In XMLNodeList 'Wird für JEDES OekoBaustoff-Material ausgeführt,das in der Datenbank liegt
                    'Zeitstempel erzeugen und in OekoBsDateCreated und OekoBsDateChanged schreiben
                    tmpString = Xml.XmlConvert.ToString(Date.Now, Xml.XmlDateTimeSerializationMode.Local)
                    ' The stamp is taken once per material inside the loop, so OekoBsDateCreated
                    ' and OekoBsDateChanged of one material are identical, while different
                    ' materials may differ slightly. Local mode writes local time followed by its
                    ' UTC offset.
                    AddElementToXMLNode(XMLElem, "OekoBsDateCreated", tmpString)
                    AddElementToXMLNode(XMLElem, "OekoBsDateChanged", tmpString)
                    AddElementToXMLNode(XMLElem, "OekoBsManufactorersID")
                Next
            End If

            '##############################################################
            '###### set schema version number to actual version number#####
            '##############################################################
            SetSchemaVersion(XMLDOM, 26)
        End With
    End Sub
    ''' <summary>
    ''' Appends four thermal-mass elements to every construction's Physics: ThermalMassInputType
    ''' "NOT_DEFINED", ThermalMassInside and ThermalMassOutside "0", and ThermalMassFreeInputInfo
    ''' with no text.
    ''' </summary>
    Private Sub Convert_026_to_027(ByVal XMLDOM As Xml.XmlDocument)
        Dim XMLElem, XMLRefElem As Xml.XmlNode
        Dim XMLNodeList As Xml.XmlNodeList
        Dim tmpString As String
        With XMLDOM
            XMLNodeList = Nothing
            XMLRefElem = Nothing
            tmpString = ""
            '####################################################################################
            '###### Add ThermalMassInputType, ThermalMassInside, ThermalMassOutside, ThermalMassFreeInputInfo
            '###### to /BelriVan/ECTConstructions/Item/Addons/Physics
            '####################################################################################
            XMLNodeList = XMLDOM.SelectNodes("/BelriVan/ECTConstructions/Item/Addons/Physics")
            If Not XMLNodeList Is Nothing Then
                For Each XMLElem In XMLNodeList 'Wird für JEDE Konstruktion, die in der Datenbank liegt ausgeführt,
                    AddElementToXMLNode(XMLElem, "ThermalMassInputType", "NOT_DEFINED")
                    AddElementToXMLNode(XMLElem, "ThermalMassInside", "0")
                    AddElementToXMLNode(XMLElem, "ThermalMassOutside", "0")
                    AddElementToXMLNode(XMLElem, "ThermalMassFreeInputInfo")
                Next
            End If

            '##############################################################
            '###### set schema version number to actual version number#####
            '##############################################################
            SetSchemaVersion(XMLDOM, 27)
        End With
    End Sub
    ''' <summary>
    ''' Splits the single shadow factor input into a winter and a summer value, with the old value
    ''' becoming the winter one.
    ''' </summary>
    Private Sub Convert_027_to_028(ByVal XMLDOM As Xml.XmlDocument)
        Dim XMLElem, XMLRefElem As Xml.XmlNode
        Dim XMLNodeList As Xml.XmlNodeList
        With XMLDOM
            XMLRefElem = Nothing
            '####################################################################################
            '###### Add DirectInput_F_s_Summer, DirectInput_F_s_Winter Flag in ECTGeometries > ECTGeometryAreas > WindowDoors
            '####################################################################################
            'Rename DirectInput_F_s to DirectInput_F_s_Winter
            RenameXMLNode(XMLDOM, "/BelriVan/ECTGeometries/Item/ECTGeometryAreas/Item/WindowsDoors/Item/ShadowSettings", "DirectInput_F_s", "DirectInput_F_s_Winter")

            XMLNodeList = XMLDOM.SelectNodes("/BelriVan/ECTGeometries/Item/ECTGeometryAreas/Item/WindowsDoors/Item/ShadowSettings")
            If Not XMLNodeList Is Nothing Then
                For Each XMLElem In XMLNodeList 'Wird für JEDES Fensteritem ausgeführt,das in der Datenbank liegt

                    ' The copy needs DirectInput_F_s_Winter in each ShadowSettings, which holds
                    ' for blocks created by Convert_025_to_026. Its text is copied unchanged, so a
                    ' winter value of 0.7 yields a summer value of 0.7 placed directly after it.
                    XMLRefElem = XMLElem.SelectSingleNode("DirectInput_F_s_Winter")
                    AddElementToXMLNodeAfter(XMLElem, "DirectInput_F_s_Summer", XMLRefElem, XMLRefElem.InnerText)
                Next
            End If

            '##############################################################
            '###### set schema version number to actual version number#####
            '##############################################################
            SetSchemaVersion(XMLDOM, 28)
        End With
    End Sub
    ''' <summary>
    ''' Rounds the three shadow angles to whole numbers, then classifies every construction layer as
    ''' homogeneous or inhomogeneous by counting its materials.
    ''' </summary>
    Private Sub Convert_028_to_029(ByVal XMLDOM As Xml.XmlDocument)
        Dim isLayerTypeInhomogeneous As Boolean
        Dim MaterialsCount As Integer
        Dim XMLNodeList, XMLNodeList2 As Xml.XmlNodeList
        Dim XMLRefElem, XMLNode, XMLNodeLayerItem As Xml.XmlNode
        With XMLDOM
            XMLRefElem = Nothing
            isLayerTypeInhomogeneous = False
            MaterialsCount = 0
            '####################################################################################
            '###### Winkelangaben von Single nach Integer konvertieren
            '************************************************************
            XMLNodeList = XMLDOM.SelectNodes("/BelriVan/ECTGeometries/Item/ECTGeometryAreas/Item/WindowsDoors/Item/ShadowSettings")
            If Not XMLNodeList Is Nothing Then
                For Each XMLNode In XMLNodeList

                    XMLRefElem = XMLNode.SelectSingleNode("HorizontalAngel")
                    ' CInt rounds the Single from SafeCSng to the nearest integer, with halves
                    ' going to the even number, so 12.5 becomes 12 and 13.5 becomes 14. XmlConvert
                    ' then writes the integer. Each ShadowSettings must contain all three angle
                    ' elements.
                    XMLRefElem.InnerText = Xml.XmlConvert.ToString(CInt(Utilities.SafeCSng(XMLRefElem.InnerText, False)))

                    XMLRefElem = XMLNode.SelectSingleNode("OverhangAngel")
                    XMLRefElem.InnerText = Xml.XmlConvert.ToString(CInt(Utilities.SafeCSng(XMLRefElem.InnerText, False)))

                    XMLRefElem = XMLNode.SelectSingleNode("SideAngel")
                    XMLRefElem.InnerText = Xml.XmlConvert.ToString(CInt(Utilities.SafeCSng(XMLRefElem.InnerText, False)))

                Next
            End If


            '####################################################################################
            '###### Neue Layertypen einführen (inhomogen / homogen) und bei den Layern vermerken 
            '************************************************************
            XMLNodeList = XMLDOM.SelectNodes("/BelriVan/ECTConstructions/Item/Addons/Layers/Item")
            If Not XMLNodeList Is Nothing Then
                ' The flag and the material count are reset for every layer, so no result carries
                ' over from the previous layer.
                For Each XMLNodeLayerItem In XMLNodeList

                    isLayerTypeInhomogeneous = False

                    'Erfassung der Materialliste für die Ermittlung des Homogen / Inhomogen - Types
                    XMLNodeList2 = XMLNodeLayerItem.SelectNodes("Materials/Item")

                    'Anzahl der Materialien zählen, um zu bestimmen welcher Layertyp vorliegt (1: homogen, >1: inhomogen)
                    MaterialsCount = 0
                    If (Not XMLNodeList2 Is Nothing) Then
                        MaterialsCount = XMLNodeList2.Count
                    End If
                    ' Example: a layer with three Materials/Item children becomes "inhomogeneous",
                    ' and one with a single material or none becomes "homogeneous". LayerType must
                    ' exist, because its text is overwritten in both branches.
                    isLayerTypeInhomogeneous = (MaterialsCount > 1)

                    If isLayerTypeInhomogeneous Then
                        XMLRefElem = XMLNodeLayerItem.SelectSingleNode("LayerType") 'Layertyp auswählen

                        XMLRefElem.InnerText = "inhomogeneous" 'Layertyp auf inhomogen setzen

                    Else
                        XMLRefElem = XMLNodeLayerItem.SelectSingleNode("LayerType") 'Layertyp auswählen
                        XMLRefElem.InnerText = "homogeneous" 'Layertyp auf homogen setzen

                        'Falls dem Element die InhomogeneousSettings angefügt wurden diese wieder entfernen
                        XMLRefElem = XMLNodeLayerItem.SelectSingleNode("InhomogeneousSettings")
                        ' Settings are removed only in the homogeneous branch, so inhomogeneous
                        ' layers keep theirs. Convert_032_to_033 creates settings for
                        ' inhomogeneous layers that still lack them.
                        If (Not XMLRefElem Is Nothing) Then
                            XMLNodeLayerItem.RemoveChild(XMLRefElem)
                        End If
                    End If
                Next
            End If

            '##############################################################
            '###### set schema version number to actual version number#####
            '##############################################################
            SetSchemaVersion(XMLDOM, 29)
        End With
    End Sub
    ''' <summary>
    ''' Adds U-value requirement fields: U_Anforderung_Typ to window placements, and a four-element
    ''' block to geometry areas.
    ''' </summary>
    Private Sub Convert_029_to_030(ByVal XMLDOM As Xml.XmlDocument)
        Dim XMLRefElem, XMLElem As Xml.XmlNode
        Dim XMLNodeList As Xml.XmlNodeList
        With XMLDOM
            XMLRefElem = Nothing
            '####################################################################################
            '###### Add node U_Anforderung_Typ to /BelriVan/ECTGeometries/Item/ECTGeometryAreas/Item/WindowsDoors/Item ###
            '####################################################################################
            XMLNodeList = XMLDOM.SelectNodes("/BelriVan/ECTGeometries/Item/ECTGeometryAreas/Item/WindowsDoors/Item")
            If Not XMLNodeList Is Nothing Then ' old documents may contain no item here
                For Each XMLElem In XMLNodeList
                    XMLRefElem = XMLElem.SelectSingleNode("ShadowSettings")
                    ' XmlConvert.ToString(0) writes "0", the same text as the literal used for the
                    ' area items below. The new element follows ShadowSettings.
                    AddElementToXMLNodeAfter(XMLElem, "U_Anforderung_Typ", XMLRefElem, Xml.XmlConvert.ToString(0))
                Next
            End If

            '####################################################################################
            '###### Add U_Anforderung, U_erfuellt, U_Anforderung_Typ, IsPartOfHeatedHull to /BelriVan/ECTGeometries/Item/ECTGeometryAreas/Item ###
            '####################################################################################
            XMLNodeList = XMLDOM.SelectNodes("/BelriVan/ECTGeometries/Item/ECTGeometryAreas/Item")
            If Not XMLNodeList Is Nothing Then ' old documents may contain no item here
                For Each XMLElem In XMLNodeList

                    XMLRefElem = XMLElem.SelectSingleNode("IncludedInBGF")

                    ' Each call returns the new node, which becomes the anchor for the next. The
                    ' four elements therefore follow IncludedInBGF in the order U_Anforderung,
                    ' U_erfuellt, U_Anforderung_Typ, IsPartOfHeatedHull. Without IncludedInBGF the
                    ' first is appended last and the other three still follow it as one block.
                    XMLRefElem = AddElementToXMLNodeAfter(XMLElem, "U_Anforderung", XMLRefElem, "0")
                    XMLRefElem = AddElementToXMLNodeAfter(XMLElem, "U_erfuellt", XMLRefElem, "false")
                    XMLRefElem = AddElementToXMLNodeAfter(XMLElem, "U_Anforderung_Typ", XMLRefElem, "0")
                    XMLRefElem = AddElementToXMLNodeAfter(XMLElem, "IsPartOfHeatedHull", XMLRefElem, "false")

                Next
            End If
            '##############################################################
            '###### set schema version number to actual version number#####
            '##############################################################
            SetSchemaVersion(XMLDOM, 30)
        End With
    End Sub
    ''' <summary>
    ''' Adds thermal resistance fields to construction physics and makes sure every thermal bridge
    ''' has a Length.
    ''' </summary>
    Private Sub Convert_030_to_031(ByVal XMLDOM As Xml.XmlDocument)
        Dim XMLElem, XMLRefElem, XMLtmpElem, XMLThermalBridgeItem As Xml.XmlNode
        Dim XMLNodeList As Xml.XmlNodeList
        With XMLDOM
            XMLNodeList = Nothing
            XMLRefElem = Nothing
            XMLtmpElem = Nothing
            '####################################################################################
            '###### Add RT_1, RT_2, RT to /BelriVan/ECTConstructions/Item/Addons/Physics ###
            '####################################################################################
            XMLNodeList = XMLDOM.SelectNodes("/BelriVan/ECTConstructions/Item/Addons/Physics")
            If Not XMLNodeList Is Nothing Then ' old documents may contain no item here
                For Each XMLElem In XMLNodeList
                    ' RT_1, RT_2 and RT are appended as "0". Convert_034_to_035 overwrites them
                    ' for UWERT constructions.
                    AddElementToXMLNode(XMLElem, "RT_1", "0")
                    AddElementToXMLNode(XMLElem, "RT_2", "0")
                    AddElementToXMLNode(XMLElem, "RT", "0")
                Next
            End If

            '####################################################################################
            '### Add Length or convert an existing Length value in /BelriVan/ECTGeometries/Item/ECTGeometryUnits/Item/ThermalBridges/Item ###
            '####################################################################################
            XMLNodeList = XMLDOM.SelectNodes("/BelriVan/ECTGeometries/Item/ECTGeometryUnits/Item/ThermalBridges/Item")
            If Not XMLNodeList Is Nothing Then ' old documents may contain no item here
                For Each XMLThermalBridgeItem In XMLNodeList
                    ' An existing Length keeps its number, but it is rewritten through SafeCSng
                    ' and XmlConvert, which formats with invariant conventions such as a decimal
                    ' point. An absent Length is created after Conductance with "0".
                    XMLtmpElem = XMLThermalBridgeItem.SelectSingleNode("Length")

                    'Falls Length bereits vorhanden ist, Wert konvertieren
                    If Not XMLtmpElem Is Nothing Then

                        'Konvertiere vorhandenen Length-Wert
                        XMLtmpElem.InnerText = Xml.XmlConvert.ToString(Utilities.SafeCSng(XMLtmpElem.InnerText, False))

                    Else
                        'sonst Erzeuge Element 'Length' und setzte valuewert auf 0
                        XMLRefElem = XMLThermalBridgeItem.SelectSingleNode("Conductance")
                        ' A bridge without Conductance gets Length appended as its last child.
                        AddElementToXMLNodeAfter(XMLThermalBridgeItem, "Length", XMLRefElem, "0")
                    End If

                Next
            End If

            '##############################################################
            '###### set schema version number to actual version number#####
            '##############################################################
            SetSchemaVersion(XMLDOM, 31)
        End With
    End Sub
    ''' <summary>
    ''' Appends u_info with no text and uDirectAsLayer as "false" to every construction's Physics.
    ''' </summary>
    Private Sub Convert_031_to_032(ByVal XMLDOM As Xml.XmlDocument)
        Dim XMLElem As Xml.XmlNode
        Dim XMLNodeList As Xml.XmlNodeList
        With XMLDOM
            XMLNodeList = Nothing
            XMLElem = Nothing
            '#################################################################################
            '###### Add u_info, uDirectAsLayer to /BelriVan/ECTConstructions/Item/Addons/Physics ###
            '#################################################################################
            XMLNodeList = XMLDOM.SelectNodes("/BelriVan/ECTConstructions/Item/Addons/Physics")
            If Not XMLNodeList Is Nothing Then ' old documents may contain no item here
                For Each XMLElem In XMLNodeList
                    AddElementToXMLNode(XMLElem, "u_info", "")
                    AddElementToXMLNode(XMLElem, "uDirectAsLayer", "false")
                Next
            End If

            '##############################################################
            '###### set schema version number to actual version number#####
            '##############################################################
            SetSchemaVersion(XMLDOM, 32)
        End With
    End Sub
    ''' <summary>
    ''' Adds AutoGenerateName "false" to constructions and windows/doors, then builds
    ''' InhomogeneousSettings for each inhomogeneous layer that has none, using its materials'
    ''' polygons. For such a layer, a first pass over the polygons decides whether the X or the Y
    ''' ordinates stay constant. A second pass turns the first three points of each material polygon
    ''' into one width entry under Material, followed by EntryType and Orientation.
    ''' </summary>
    Private Sub Convert_032_to_033(ByVal XMLDOM As Xml.XmlDocument)
        Dim XMLNodeList, XMLNodeList2, XMLNodeList3 As Xml.XmlNodeList
        Dim XMLNodeItem, XMLMatItem, XMLLayerItem, XMLInhoSettingsItem, XMLRefElem, XMLMaterialElem, XMLMaterialUniqueIDElem, XMLinhomOrientation, XMLItem As Xml.XmlNode
        ' PointDifference carries only the X and Y last read from a polygon point. PointA, PointB
        ' and PointC hold the first three points of the current material polygon. These objects
        ' live for the whole step, so a coordinate missing from a point keeps the value read
        ' earlier, possibly from another material.
        Dim PointDifference As New ECTPolygonPoint
        Dim PointA As New ECTPolygonPoint
        Dim PointB As New ECTPolygonPoint
        Dim PointC As New ECTPolygonPoint
        Dim tempX As Single
        Dim tempY As Single
        Dim TempAbsolut As Single
        Dim TempProcentual As Single
        Dim isXequal As Boolean
        Dim isYequal As Boolean
        Dim Orientiation As ENUMOrientation
        Dim PolygonNumber As Integer
        With XMLDOM
            XMLNodeList = Nothing
            XMLNodeList2 = Nothing
            XMLNodeList3 = Nothing
            XMLLayerItem = Nothing
            XMLInhoSettingsItem = Nothing
            XMLMaterialElem = Nothing
            XMLMaterialUniqueIDElem = Nothing
            XMLNodeItem = Nothing
            '#################################################################################
            '###### Add AutogenerateName to /BelriVan/ECTConstructions/Item ###
            '#################################################################################
            XMLNodeList = XMLDOM.SelectNodes("/BelriVan/ECTConstructions/Item")
            If Not XMLNodeList Is Nothing Then ' old documents may contain no item here
                For Each XMLNodeItem In XMLNodeList
                    ' AutoGenerateName is appended as the last child of each construction item,
                    ' and in the next loop of each window/door item.
                    AddElementToXMLNode(XMLNodeItem, "AutoGenerateName", "false")
                Next
            End If
            '#################################################################################
            '###### Add AutogenerateName to /BelriVan/ECTWindowDoors/Item ###
            '#################################################################################
            XMLNodeList = XMLDOM.SelectNodes("/BelriVan/ECTWindowDoors/Item")
            If Not XMLNodeList Is Nothing Then ' old documents may contain no item here
                For Each XMLNodeItem In XMLNodeList
                    AddElementToXMLNode(XMLNodeItem, "AutoGenerateName", "false")
                Next
            End If

            '#################################################################################
            '###### Convert old Inhomogeneous_Settings to new inhomogeneous settings
            '#################################################################################
            'Find all layers
            XMLNodeList = XMLDOM.SelectNodes("/BelriVan/ECTConstructions/Item/Addons/Layers/Item")
            If Not XMLNodeList Is Nothing Then ' old documents may contain no item here
                For Each XMLLayerItem In XMLNodeList
                    'Check if the layer is of type inhomogeneous but InhomogeneousSettings do not exist
                    XMLRefElem = XMLLayerItem.SelectSingleNode("LayerType")
                    XMLInhoSettingsItem = XMLLayerItem.SelectSingleNode("InhomogeneousSettings")
                    ' The plain And evaluates both sides, so LayerType must exist on every layer
                    ' even when settings are present. Only layers that Convert_028_to_029 marked
                    ' "inhomogeneous" and that still lack settings are converted.
                    If XMLRefElem.InnerText = "inhomogeneous" And XMLInhoSettingsItem Is Nothing Then
                        'Create settings-element and it's sub-elements
                        XMLInhoSettingsItem = AddElementToXMLNode(XMLLayerItem, "InhomogeneousSettings", "")

                        'Find all materials inside the - from now on tempary - layer.polygon
                        XMLNodeList = XMLLayerItem.SelectNodes("Materials/Item")

                        'Find out if all Points of the tempary - layer.polygon have equal X or Y ordinates to identify the orientation of the polygons
                        If Not XMLNodeList Is Nothing Then
                            For Each XMLMatItem In XMLNodeList
                                'Check Polygon equality
                                XMLNodeList2 = XMLMatItem.SelectNodes("Polygon/Item")

                                ' The flags are reset for each material, so after this loop they
                                ' describe only the last material's polygon.
                                tempX = 0
                                tempY = 0
                                isXequal = True
                                isYequal = True

                                If Not XMLNodeList2 Is Nothing Then
                                    For Each XMLItem In XMLNodeList2
                                        'get x ordinate
                                        XMLRefElem = XMLItem.SelectSingleNode("X")
                                        If Not XMLRefElem Is Nothing Then
                                            ' When a point has no X element, PointDifference.X
                                            ' keeps its previous value, and the comparison below
                                            ' uses that value. The same holds for Y.
                                            PointDifference.X = Utilities.SafeCSng(XMLRefElem.InnerText, False)
                                        End If
                                        'get y ordinate
                                        XMLRefElem = XMLItem.SelectSingleNode("Y")
                                        If Not XMLRefElem Is Nothing Then
                                            PointDifference.Y = Utilities.SafeCSng(XMLRefElem.InnerText, False)
                                        End If
                                        ' A zero ordinate on either side skips the comparison. For
                                        ' points (0,0), (2,0), (2,5), (0,5), X runs 0,2,2,0 and
                                        ' only 2 vs 2 is compared, so isXequal stays True. Y runs
                                        ' 0,0,5,5 and only 5 vs 5 is compared, so isYequal also
                                        ' stays True.
                                        If Not PointDifference.X = 0 And Not tempX = 0 Then
                                            If Not tempX = PointDifference.X Then
                                                isXequal = False
                                            End If
                                        End If
                                        If Not PointDifference.Y = 0 And Not tempY = 0 Then
                                            If Not tempY = PointDifference.Y Then
                                                isYequal = False
                                            End If
                                        End If

                                        ' The current point becomes the previous one for the next
                                        ' comparison. tempX and tempY go back to 0 only when the
                                        ' next material starts.
                                        tempX = PointDifference.X
                                        tempY = PointDifference.Y
                                    Next
                                End If
                            Next
                        End If

                        'get XMLMatItems
                        XMLNodeList2 = XMLLayerItem.SelectNodes("Materials/Item")

                        'Create structure of ECTConstructionAddonsLayersInhomogeneousSettingsMaterials
                        XMLMaterialElem = AddElementToXMLNode(XMLInhoSettingsItem, "Material", "")

                        'Loop through all Polygons which were found
                        If Not XMLNodeList2 Is Nothing Then
                            For Each XMLMatItem In XMLNodeList2
                                'get all materials ordinates
                                XMLNodeList3 = XMLMatItem.SelectNodes("Polygon/Item")

                                XMLMaterialUniqueIDElem = XMLMatItem.SelectSingleNode("MaterialUniqueID")

                                ' PolygonNumber counts from 1 for each material. Points four and
                                ' beyond are read but not stored in A, B or C.
                                PolygonNumber = 1 'Helps to remember whether Point was first, second, third point..

                                If Not XMLNodeList3 Is Nothing Then
                                    For Each XMLNodeItem In XMLNodeList3
                                        'get x ordinate
                                        XMLRefElem = XMLNodeItem.SelectSingleNode("X")
                                        If Not XMLRefElem Is Nothing Then
                                            PointDifference.X = Utilities.SafeCSng(XMLRefElem.InnerText, False)
                                        End If

                                        'get y ordinate
                                        XMLRefElem = XMLNodeItem.SelectSingleNode("Y")
                                        If Not XMLRefElem Is Nothing Then
                                            PointDifference.Y = Utilities.SafeCSng(XMLRefElem.InnerText, False)
                                        End If
                                        If PolygonNumber = 1 Then
                                            'first Point should allways be within A (Polygon.Point(1))
                                            PointA.X = PointDifference.X
                                            PointA.Y = PointDifference.Y
                                        ElseIf PolygonNumber = 2 Then
                                            'Second Point should allways be within B (Polygon.Point(2))
                                            PointB.X = PointDifference.X
                                            PointB.Y = PointDifference.Y
                                        ElseIf PolygonNumber = 3 Then
                                            'Third Point should allways be within C (Polygon.Point(3))
                                            PointC.X = PointDifference.X
                                            PointC.Y = PointDifference.Y
                                        End If
                                        'increment PolygonNumber to get the consitent numbering and correct materials
                                        PolygonNumber = PolygonNumber + 1
                                    Next
                                End If

                                'Subtract Point coordinates which are concerning the given polygon orientation
                                If isXequal Then
                                    ' isXequal is checked first, so it wins when both flags are
                                    ' True. With the example polygon above, TempAbsolut = C.Y -
                                    ' B.Y = 5 - 0 = 5 and the orientation is horizontal.
                                    ' ProcentualValue and EffectiveProcentual receive the same
                                    ' number as AbsoluteValue.
                                    TempAbsolut = PointC.Y - PointB.Y
                                    TempProcentual = TempAbsolut
                                    Orientiation = ENUMOrientation.horizontal

                                ElseIf isYequal Then
                                    ' This branch applies only when X is not constant but Y is.
                                    ' The width is then B.X - A.X and the orientation vertical.
                                    ' When neither flag holds, TempAbsolut and Orientiation keep
                                    ' the values left by the previous material or layer.
                                    TempAbsolut = PointB.X - PointA.X
                                    TempProcentual = TempAbsolut
                                    Orientiation = ENUMOrientation.vertical
                                End If

                                'Create material structure & add absolut, procentual, uniqueid & materialuniqueid
                                XMLinhomOrientation = AddElementToXMLNode(XMLMaterialElem, "ECTConstructionAddonsLayersInhomogeneousSettingsMaterials", "")
                                ' XmlConvert writes the Single with invariant formatting, so 5
                                ' becomes "5" and 0.5 becomes "0.5".
                                AddElementToXMLNode(XMLinhomOrientation, "AbsoluteValue", Xml.XmlConvert.ToString(TempAbsolut))
                                AddElementToXMLNode(XMLinhomOrientation, "ProcentualValue", Xml.XmlConvert.ToString(TempProcentual))
                                AddElementToXMLNode(XMLinhomOrientation, "EffectiveProcentual", Xml.XmlConvert.ToString(TempProcentual))
                                AddElementToXMLNode(XMLinhomOrientation, "MaterialUniqueID", XMLMaterialUniqueIDElem.InnerText)
                                AddElementToXMLNode(XMLinhomOrientation, "UniqueID", Utilities.CreateUniqueID())

                            Next
                        End If

                        'add default inhomogeneousSettings-Type and -Orientation
                        AddElementToXMLNode(XMLInhoSettingsItem, "EntryType", ENUMEntryType.Absolute.ToString)
                        ' EntryType is set to Absolute here. Orientation is written once per
                        ' layer, after all material entries, and carries the value from the last
                        ' material processed.
                        AddElementToXMLNode(XMLInhoSettingsItem, "Orientation", Orientiation.ToString)
                    End If

                Next
            End If

            '##############################################################
            '###### set schema version number to actual version number#####
            '##############################################################
            SetSchemaVersion(XMLDOM, 33)
        End With
    End Sub
    ''' <summary>
    ''' Removes a construction Layers node only when it is the single Layers node in the whole
    ''' document and has no content.
    ''' </summary>
    Private Sub Convert_033_to_034(ByVal XMLDOM As Xml.XmlDocument)
        Dim XMLNodeList As Xml.XmlNodeList
        Dim XMLAddonsElem, XMLLayerElem, XMLRefElem As Xml.XmlNode

        With XMLDOM
            XMLNodeList = Nothing
            XMLAddonsElem = Nothing
            XMLLayerElem = Nothing
            XMLRefElem = Nothing

            '#################################################################################
            '###### Remove a single empty Layers node from the constructions
            '#################################################################################

            'select all Layers nodes
            XMLNodeList = XMLDOM.SelectNodes("/BelriVan/ECTConstructions/Item/Addons/Layers")

            If Not XMLNodeList Is Nothing Then ' old documents may contain no item here
                ' The count covers the whole document. With two constructions, one with an empty
                ' Layers and one with filled Layers, Count is 2 and nothing is removed. Only a
                ' lone Layers node with no child content qualifies.
                If XMLNodeList.Count = 1 AndAlso XMLNodeList.Item(0).InnerXml = "" Then
                    'only proceeed if exactly one empty Layers node was found so no "real" layers node gets leaved behind
                    XMLAddonsElem = XMLDOM.SelectSingleNode("/BelriVan/ECTConstructions/Item/Addons")
                    XMLLayerElem = XMLDOM.SelectSingleNode("/BelriVan/ECTConstructions/Item/Addons/Layers")

                    ' The plain And evaluates both Is Nothing tests. Removal happens only when
                    ' both nodes were found.
                    If Not XMLAddonsElem Is Nothing And Not XMLLayerElem Is Nothing Then
                        XMLAddonsElem.RemoveChild(XMLLayerElem)
                    End If
                End If
            End If

            '##############################################################
            '###### set schema version number to actual version number#####
            '##############################################################
            SetSchemaVersion(XMLDOM, 34)
        End With
    End Sub
    ''' <summary>
    ''' Clears the reference-window flag on window/door bodies that have window bars. For
    ''' constructions entered as a U-value, it then derives R, RT, RT_1 and RT_2 from u and the two
    ''' surface resistances.
    ''' </summary>
    Private Sub Convert_034_to_035(ByVal XMLDOM As Xml.XmlDocument)
        Dim XMLNodeList As Xml.XmlNodeList
        Dim XMLElem, XMLValueElem, XMLWindowBarposElem, XMLWindowsbarElem, XMLItem As Xml.XmlNode
        Dim VerticalWindowbarNumber, HorizontalWindowbarNumber As Single

        With XMLDOM
            XMLNodeList = Nothing
            XMLElem = Nothing
            XMLValueElem = Nothing
            XMLWindowBarposElem = Nothing
            XMLWindowsbarElem = Nothing
            HorizontalWindowbarNumber = 0
            VerticalWindowbarNumber = 0
            '#################################################################################
            '# Reset reference window flag of windows with window bars
            '#################################################################################
            'Get all Windows/Doors
            'Falls ein Fenster die Standardfensterkonstruktion ist, aber Sprossen besitzt, ist es keine Standardfensterkonstruktion mehr
            XMLNodeList = XMLDOM.SelectNodes("/BelriVan/ECTWindowDoors/Item")
            If Not XMLNodeList Is Nothing Then ' old documents may contain no WindowDoor
                For Each XMLItem In XMLNodeList
                    ' "./Addons/Body" selects the same children as "Addons/Body". Items without a
                    ' Body are skipped.
                    XMLElem = XMLItem.SelectSingleNode("./Addons/Body")
                    If Not XMLElem Is Nothing Then
                        XMLValueElem = XMLElem.SelectSingleNode("./IsReferenceWindow")
                        If Not XMLValueElem Is Nothing Then
                            ' Only the exact text "true" counts as set. A reference window keeps
                            ' "true" when both bar counts are absent or not above 0. Example:
                            ' VerticalWindowbarCount 2 with HorizontalWindowbarCount 0 sets
                            ' IsReferenceWindow to "false".
                            If XMLValueElem.InnerText = "true" Then
                                'Sprossenanzahl ermitteln
                                HorizontalWindowbarNumber = 0
                                VerticalWindowbarNumber = 0

                                XMLWindowsbarElem = XMLElem.SelectSingleNode("./VerticalWindowbarCount")
                                ' The counts are read as Single through SafeCSng, and either count
                                ' alone being above 0 is enough to clear the flag.
                                If Not XMLWindowsbarElem Is Nothing Then VerticalWindowbarNumber = Utilities.SafeCSng(XMLWindowsbarElem.InnerText, False)
                                XMLWindowBarposElem = XMLElem.SelectSingleNode("./HorizontalWindowbarCount")
                                If Not XMLWindowBarposElem Is Nothing Then HorizontalWindowbarNumber = Utilities.SafeCSng(XMLWindowBarposElem.InnerText, False)

                                If VerticalWindowbarNumber > 0 Or HorizontalWindowbarNumber > 0 Then
                                    XMLValueElem.InnerText = "false" 'if windowbar more than 0, set to false 
                                End If
                            End If
                        End If
                    End If
                Next
            End If
            '################################################################
            '# Calculate R and Rt from the u-value of constructions with u-value input
            '###############################################################
            XMLNodeList = XMLDOM.SelectNodes("/BelriVan/ECTConstructions/Item")
            If Not XMLNodeList Is Nothing Then ' old documents may contain no construction
                ' These variables are declared once for the whole loop. Each qualifying
                ' construction assigns them before use, so no value from one construction enters
                ' another's calculation.
                Dim InputType As XmlNode = Nothing
                Dim Physic_UEingabeart As XmlNode = Nothing
                Dim Uw_XMLNode As XmlNode = Nothing
                Dim gs_b_i As XmlNode = Nothing
                Dim gs_b_e As XmlNode = Nothing
                Dim R As XmlNode = Nothing
                Dim RT As XmlNode = Nothing
                Dim RT_1 As XmlNode = Nothing
                Dim RT_2 As XmlNode = Nothing
                Dim Uw_Value As Single = 0
                Dim gs_i_Rsi As Single = 0
                Dim gs_e_Rse As Single = 0
                Dim RtValue As Single = 0
                Dim Rt_1_2 As Single = 0

                For Each XMLElem In XMLNodeList
                    InputType = XMLElem.SelectSingleNode("./Addons/InputType")
                    'If Uw Type then Rt_1, Rt_2, Rt = R(Uw)
                    If Not InputType Is Nothing AndAlso InputType.InnerText = "UWERT" Then

                        ' Constructions are processed only when Addons/InputType reads exactly
                        ' "UWERT" and a Physics block exists. All others keep their R and RT
                        ' values.
                        Physic_UEingabeart = XMLElem.SelectSingleNode("./Addons/Physics")
                        If Not Physic_UEingabeart Is Nothing Then

                            Uw_XMLNode = Physic_UEingabeart.SelectSingleNode("./u")
                            gs_b_i = Physic_UEingabeart.SelectSingleNode("./RS_i")
                            gs_b_e = Physic_UEingabeart.SelectSingleNode("./RS_e")
                            ' u, RS_i and RS_e must all exist, otherwise the construction is left
                            ' unchanged.
                            If Not Uw_XMLNode Is Nothing And Not gs_b_i Is Nothing And Not gs_b_e Is Nothing Then

                                Uw_Value = Utilities.SafeCSng(Uw_XMLNode.InnerText, False)
                                gs_i_Rsi = Utilities.SafeCSng(gs_b_i.InnerText, False)
                                gs_e_Rse = Utilities.SafeCSng(gs_b_e.InnerText, False)

                                'Calculate R without the surface resistances
                                RtValue = Utilities.Div(1.0F, Uw_Value) - gs_i_Rsi - gs_e_Rse
                                ' Worked case, assuming Div(1, U) returns the quotient: u 0.25,
                                ' RS_i 0.13 and RS_e 0.04 give 4 - 0.13 - 0.04 = 3.83 for R, and 4
                                ' for RT, RT_1 and RT_2. A negative result, such as u 10 with the
                                ' same surface values (0.1 - 0.17), is set to 0.
                                If RtValue < 0 Then RtValue = 0
                                Rt_1_2 = Utilities.Div(1.0F, Uw_Value)


                                ' Each target is written only if present. R comes from
                                ' Convert_014_to_015, and the three RT values from
                                ' Convert_030_to_031, which created them as "0".
                                R = Physic_UEingabeart.SelectSingleNode("./R")
                                If Not R Is Nothing Then R.InnerText = XmlConvert.ToString(RtValue)

                                RT = Physic_UEingabeart.SelectSingleNode("./RT")
                                If Not RT Is Nothing Then RT.InnerText = XmlConvert.ToString(Rt_1_2)

                                RT_1 = Physic_UEingabeart.SelectSingleNode("./RT_1")
                                If Not RT_1 Is Nothing Then RT_1.InnerText = XmlConvert.ToString(Rt_1_2)

                                RT_2 = Physic_UEingabeart.SelectSingleNode("./RT_2")
                                If Not RT_2 Is Nothing Then RT_2.InnerText = XmlConvert.ToString(Rt_1_2)
                            End If
                        End If
                    End If
                Next
            End If
            '##############################################################
            '###### set schema version number to actual version number#####
            '##############################################################
            SetSchemaVersion(XMLDOM, 35)
        End With
    End Sub
    ''' <summary>
    ''' Clears IsReferenceWindow on reference windows whose glass perimeter is flagged as free
    ''' input. As in the window-bar check of Convert_034_to_035, only the exact text "true" counts
    ''' on both flags.
    ''' </summary>
    Private Sub Convert_035_to_036(ByVal XMLDOM As Xml.XmlDocument)
        Dim XMLNodeList As Xml.XmlNodeList
        Dim XMLItem, XMLElem, XMLValueElem, XMLglasperimeterElem As Xml.XmlNode
        With XMLDOM
            XMLNodeList = Nothing
            XMLElem = Nothing
            XMLValueElem = Nothing
            XMLglasperimeterElem = Nothing

            '#################################################################################
            '# Standardfensterkonstruktion umsetzen
            '#################################################################################
            'Falls ein Fenster die Standardfensterkonstruktion ist, dort aber ein benutzerdefinierter Glasrand vorhanden ist, Standardfensterkonstruktion zurücksetzen
            XMLNodeList = XMLDOM.SelectNodes("/BelriVan/ECTWindowDoors/Item")
            If Not XMLNodeList Is Nothing Then ' old documents may contain no WindowDoor
                For Each XMLItem In XMLNodeList 'Wird für JEDES Fensteritem ausgeführt, das in der Datenbank liegt
                    XMLElem = XMLItem.SelectSingleNode("./Addons/Body")
                    If Not XMLElem Is Nothing Then
                        XMLValueElem = XMLElem.SelectSingleNode("./IsReferenceWindow")
                        If Not XMLValueElem Is Nothing Then
                            If XMLValueElem.InnerText = "true" Then
                                'falls Glasrand benutzerdefiniert, keine Standardfensterkonstruktion
                                XMLglasperimeterElem = XMLElem.SelectSingleNode("./Glasperimeter_FreeInput_Checked")
                                If Not XMLglasperimeterElem Is Nothing Then
                                    ' A Glasperimeter_FreeInput_Checked that is absent or holds
                                    ' any other text leaves the reference flag as it is.
                                    If XMLglasperimeterElem.InnerText = "true" Then
                                        XMLValueElem.InnerText = "false" 'if glass perimeter is user-defined, set to false 
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next
            End If
            '##############################################################
            '###### set schema version number to actual version number#####
            '##############################################################
            SetSchemaVersion(XMLDOM, 36)
        End With
    End Sub

#End Region

#Region "Helper functions"

    ''' <summary>
    ''' /BelriVan/SchemaVersion must already exist. The prefixed form is always written, so 17
    ''' becomes "SchemaVersion_17", even when the file held a bare "2".
    ''' </summary>
    Private Sub SetSchemaVersion(ByVal XMLDOM As Xml.XmlDocument, ByVal newVersion As Integer)
        With XMLDOM
            ' GetSchemaVersion reverses this by cutting the 14-character prefix, so the value
            ' makes a round trip: 23 is stored as "SchemaVersion_23" and read back as 23.
            .SelectSingleNode("/BelriVan/SchemaVersion").InnerText = SchemaversionStringPrefix & newVersion
        End With
    End Sub

    ''' <summary>
    ''' CStr converts the value using VB conversion rules, and the result replaces all existing
    ''' content of the node. Convert_009_to_010 uses it to overwrite Type.
    ''' </summary>
    Private Sub SetXMLNodeValue(ByVal XmlNode As Xml.XmlNode, ByVal NodeValue As Object)
        XmlNode.InnerText = CStr(NodeValue)
    End Sub

    ''' <summary>
    ''' Reads the stored version number. A missing SchemaVersion node gives 0, the bare text "2" is
    ''' taken as is, and any other text has its first 14 characters cut before Val parses the rest.
    ''' </summary>
    Private Function GetSchemaVersion(ByVal XMLDOM As Xml.XmlDocument) As Integer
        Dim XMLElem As System.Xml.XmlNode
        Dim Schemaversion As String = ""

        With XMLDOM
            XMLElem = .SelectSingleNode("/BelriVan/SchemaVersion")
            If XMLElem IsNot Nothing Then
                Schemaversion = XMLElem.InnerText
                If Schemaversion <> "2" Then ' fix inconsistency
                    Schemaversion = Right(Schemaversion, Len(Schemaversion) - Len(SchemaversionStringPrefix))
                End If
            Else
                Return 0
            End If
        End With

        ' Val stops at the first character it cannot read, so a remainder "12abc" gives 12, and a
        ' remainder with no leading digits gives 0.
        Return Val(Schemaversion)
    End Function

    ''' <summary>
    ''' Creates an element in the parent's document, sets its text through CStr when a value is
    ''' given, and inserts it before refChildBefore, or appends it last when that is Nothing. It
    ''' returns the new element so callers can add children or chain inserts. refChildBefore must be
    ''' a child of the parent, otherwise InsertBefore raises ArgumentException.
    ''' </summary>
    Private Function AddElementToXMLNode(ByVal ParentXMlNode As XmlNode, _
                                         ByVal NodeName As String, _
                                         Optional ByVal NodeValue As Object = Nothing, _
                                         Optional ByVal refChildBefore As XmlNode = Nothing) As XmlNode
        Dim xmlNode As System.Xml.XmlNode

        ' The parent must be a node inside a document, not the XmlDocument itself, whose
        ' OwnerDocument is Nothing.
        xmlNode = ParentXMlNode.OwnerDocument.CreateElement(NodeName)

        If Not NodeValue Is Nothing Then
            xmlNode.InnerText = CStr(NodeValue)
        End If

        If refChildBefore Is Nothing Then
            ParentXMlNode.AppendChild(xmlNode)
        Else
            ParentXMlNode.InsertBefore(xmlNode, refChildBefore)
        End If

        Return xmlNode
    End Function

    ''' <summary>
    ''' Works like AddElementToXMLNode but places the element directly after refChildAfter, and here
    ''' the value parameter comes last. Steps rely on the returned node to chain several inserts in
    ''' order, as Convert_029_to_030 does.
    ''' </summary>
    Private Function AddElementToXMLNodeAfter(ByVal ParentXMlNode As XmlNode, _
                                             ByVal NodeName As String, _
                                              ByVal refChildAfter As XmlNode, _
                                             Optional ByVal NodeValue As Object = Nothing) As XmlNode
        Dim xmlNode As System.Xml.XmlNode

        xmlNode = ParentXMlNode.OwnerDocument.CreateElement(NodeName)

        If Not NodeValue Is Nothing Then
            xmlNode.InnerText = CStr(NodeValue)
        End If

        ' A Nothing anchor appends the element as the last child. This is how the steps handle
        ' documents that lack the expected sibling.
        If refChildAfter Is Nothing Then
            ParentXMlNode.AppendChild(xmlNode)
        Else
            ParentXMlNode.InsertAfter(xmlNode, refChildAfter)
        End If


        Return xmlNode
    End Function

    ''' <summary>
    ''' NodeName is evaluated as an XPath relative to the parent, and only the first match is
    ''' removed. No match leaves the parent unchanged. The match must be a direct child, since
    ''' RemoveChild is called on the parent.
    ''' </summary>
    Private Sub DelElementFromXMLNode(ByVal ParentXMlNode As XmlNode, _
                                      ByVal NodeName As String)
        Dim XMLNode As System.Xml.XmlNode

        XMLNode = ParentXMlNode.SelectSingleNode(NodeName)
        If Not XMLNode Is Nothing Then
            ParentXMlNode.RemoveChild(XMLNode)
        End If

    End Sub

    ''' <summary>
    ''' Element names cannot be changed in place. Each match of NodeXPath/NodeOldName is therefore
    ''' replaced by a new NodeNewName element inserted before it, holding deep clones of all its
    ''' child nodes and attributes, and then the original is removed. Every match under every node
    ''' selected by NodeXPath is handled. Example: Item/Zone1UniqueID with text abc becomes
    ''' Item/ECTGeometryUnit1UniqueID with text abc in the same sibling slot.
    ''' </summary>
    Private Sub RenameXMLNode(ByVal RootXMlNode As XmlNode, _
                              ByVal NodeXPath As String, _
                              ByVal NodeOldName As String, _
                              ByVal NodeNewName As String)
        Dim XMLNode, XMLNodeNew, ParentNode As System.Xml.XmlNode
        Dim XMLNodeList As Xml.XmlNodeList
        Dim ChildNode As Xml.XmlNode
        Dim Attribute As Xml.XmlAttribute

        XMLNode = RootXMlNode.SelectSingleNode(NodeXPath)
        XMLNodeList = RootXMlNode.SelectNodes(NodeXPath & "/" & NodeOldName)
        If Not XMLNodeList Is Nothing Then
            For Each XMLNode In XMLNodeList
                ParentNode = XMLNode.ParentNode
                ' Inserting before the old node, rather than appending, keeps sibling order, so
                ' the renamed element stays between the same neighbours.
                XMLNodeNew = AddElementToXMLNode(ParentNode, NodeNewName, , XMLNode)
                For Each ChildNode In XMLNode.ChildNodes
                    XMLNodeNew.AppendChild(ChildNode.Clone)
                Next
                For Each Attribute In XMLNode.Attributes
                    ' Clone returns XmlNode, so each attribute copy is cast back to XmlAttribute
                    ' before it is appended. The originals stay on the node that is removed next.
                    XMLNodeNew.Attributes.Append(CType(Attribute.Clone, Xml.XmlAttribute))
                Next
                XMLNode.ParentNode.RemoveChild(XMLNode)
            Next
        End If
    End Sub

#End Region

End Module
