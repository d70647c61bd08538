Imports System.Xml.Serialization

''' <summary>
''' With one member, every unset field of this type reads as Direkt, because an enum field
''' defaults to 0.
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

<Serializable()> _
Public Enum ENUMECTGeometryUnitType _
    As Integer
    Exterior = 0
    ''' <summary>
    ''' Identifiers cannot hold a dot, so XmlEnum puts "1.5m" into the XML text in place of the
    ''' member name.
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
    ''' XML stores member names and binary serialization stores the numbers, so renaming or
    ''' renumbering a member changes how saved data is read; new kinds go at the end with a new
    ''' number.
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

<Serializable()> _
Public Enum ENUMCalcThermicType _
    As Integer
    FLEX_CHECKBOX_STATE_CHECKED = 0
    FLEX_CHECKBOX_STATE_CHECKED_GRAYED = 1
    FLEX_CHECKBOX_STATE_UNCHECKED = 2
    FLEX_CHECKBOX_STATE_UNCHECKED_GRAYED = 3
End Enum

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
    ''' Value 0 is taken by SchemaVersion_36, so another version needs its own number.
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
    ''' <summary>
    ''' UNDEF is 0, so a field never set reads as UNDEF rather than VALUES.
    ''' </summary>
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
    ''' Identifiers cannot start with a digit; XmlEnum writes "2D" and "3D", so Item2D and
    ''' Item3D can be renamed without changing the XML.
    ''' </summary>
    <XmlEnum("2D")> Item2D = 0
    <XmlEnum("3D")> Item3D = 1
End Enum


<Serializable()> _
Public Enum ENUMThermalMassInputType _
    As Integer
    ''' <summary>
    ''' NOT_DEFINED at 0 is what an unset field holds; Calculated and FreeInput must be set
    ''' explicitly.
    ''' </summary>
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
    ''' <summary>
    ''' The XML holds the name as spelled here, so changing its spelling changes saved data.
    ''' </summary>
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
<Serializable()> _
 Public Enum ENUMdeltaTType _
  As Integer
    ''' <summary>
    ''' Brackets are needed because Default is a keyword; the name written to XML is still
    ''' "default".
    ''' </summary>
    [default] = 0
    userdefined = 1
End Enum


<Serializable()> _
Public Enum ENUMConstructionInputType _
    As Integer
    NOT_DEFINED = 0
    SCHICHTAUFBAU = 1
    UWERT = 2
    RCWERT = 3
End Enum
