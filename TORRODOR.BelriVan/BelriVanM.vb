''' <summary>
''' Supplies module-wide helpers for German display names of construction and window/door types,
''' per-type constant factors, and merging of generic geometry parameters by UniqueID. It also holds
''' shared state. gBelriVanUtils is created with the module. DummyMaterial stays Nothing until
''' InitGlobals runs, so InitGlobals must be called before any code reads it.
''' </summary>
Public Module BelriVanM
    Public Const DummyMaterialUniqueID As String = "BS-QUAVOLIO-BS-Katalog 1000"
    Public gBelriVanUtils As New BelriVanUtils

    Public DummyMaterial As ECTMaterial

    ''' <summary>
    ''' Returns singular or plural German text per construction type, or "" for a type not listed.
    ''' IIf evaluates both texts and returns Object, which is converted to String on assignment.
    ''' </summary>
    Public Function GetConstructionTypeText(pConstructionType As ENUMConstructionType, Optional Plural As Boolean = False) As String
        GetConstructionTypeText = ""
        Select Case pConstructionType
            Case ENUMConstructionType.EXTERNAL_WALL
                GetConstructionTypeText = IIf(Plural = False, "Außenwand", "Außenwände")
            Case ENUMConstructionType.EXTERNAL_WALL_REAR_VENTILATED
                GetConstructionTypeText = IIf(Plural = False, "Außenwand mit Hinterlüftung", "Außenwände mit Hinterlüftung")
            Case ENUMConstructionType.EXTERNAL_WALL_TO_EARTH
                GetConstructionTypeText = IIf(Plural = False, "erdanliegende Wand", "erdanliegende Wände")
            Case ENUMConstructionType.INTERNAL_WALL
                GetConstructionTypeText = IIf(Plural = False, "Innenwand", "Innenwände")
            Case ENUMConstructionType.ROOF
                GetConstructionTypeText = IIf(Plural = False, "Dach ohne Hinterlüftung", "Dächer ohne Hinterlüftung")
            Case ENUMConstructionType.ROOF_REAR_VENTILATED
                GetConstructionTypeText = IIf(Plural = False, "Dach mit Hinterlüftung", "Dächer mit Hinterlüftung")
            Case ENUMConstructionType.GROUND_FLOOR
                GetConstructionTypeText = IIf(Plural = False, "erdanliegender Fußboden", "erdanliegende Fußböden")
            Case ENUMConstructionType.SLAB_OVER_THOROUGHFARE
                GetConstructionTypeText = IIf(Plural = False, "Decke über Außenluft (Durchfahrten, Erker, ..)", "Decken über Außenluft (Durchfahrten, Erker, ..)")
            Case ENUMConstructionType.INTERMEDIATE_FLOOR_HEATFLOW_DOWNWARDS
                GetConstructionTypeText = IIf(Plural = False, "Decke mit Wärmestrom nach unten", "Decken mit Wärmestrom nach unten")
            Case ENUMConstructionType.INTERMEDIATE_FLOOR_HEATFLOW_UPWARDS
                GetConstructionTypeText = IIf(Plural = False, "Decke mit Wärmestrom nach oben", "Decken mit Wärmestrom nach oben")
            Case ENUMConstructionType.INTERMEDIATE_FLOOR_NO_HEATFLOW
                GetConstructionTypeText = IIf(Plural = False, "Trenndecke", "Trenndecken")
        End Select
    End Function

    ''' <summary>
    ''' Window types return the same text whatever Plural is. Only door types have plural forms.
    ''' </summary>
    Public Function GetWindowDoorTypeText(pWindowDoorType As ENUMWindowDoorType, Optional Plural As Boolean = False) As String
        GetWindowDoorTypeText = ""
        Select Case pWindowDoorType
            Case ENUMWindowDoorType.EXTERNALWINDOW
                GetWindowDoorTypeText = "Außenfenster"
            Case ENUMWindowDoorType.INTERNALWINDOW
                GetWindowDoorTypeText = "Innenfenster"
            Case ENUMWindowDoorType.EXTERNALDOOR
                GetWindowDoorTypeText = IIf(Plural = False, "Außentür", "Außentüren")
            Case ENUMWindowDoorType.INTERNALDOOR
                GetWindowDoorTypeText = IIf(Plural = False, "Innentür", "Innentüren")
        End Select
    End Function

    ''' <summary>
    ''' Returns a fixed Single per construction type. For example, ROOF gives 0.1 here and 0.04 from
    ''' GetRseValue. Any unlisted value reaches Return Nothing, which for Single is 0.
    ''' </summary>
    Public Function GetRsiValue(pConstructionType As ENUMConstructionType) As Single
        Select Case pConstructionType
            Case ENUMConstructionType.EXTERNAL_WALL
                Return 0.13
            Case ENUMConstructionType.EXTERNAL_WALL_REAR_VENTILATED
                Return 0.13
            Case ENUMConstructionType.EXTERNAL_WALL_TO_EARTH
                Return 0.13
            Case ENUMConstructionType.GROUND_FLOOR
                Return 0.17
            Case ENUMConstructionType.INTERMEDIATE_FLOOR_HEATFLOW_DOWNWARDS
                Return 0.17
            Case ENUMConstructionType.INTERMEDIATE_FLOOR_HEATFLOW_UPWARDS
                Return 0.1
            Case ENUMConstructionType.INTERMEDIATE_FLOOR_NO_HEATFLOW
                Return 0.13
            Case ENUMConstructionType.INTERNAL_WALL
                Return 0.13
            Case ENUMConstructionType.ROOF
                Return 0.1
            Case ENUMConstructionType.ROOF_REAR_VENTILATED
                Return 0.1
            Case ENUMConstructionType.SLAB_OVER_THOROUGHFARE
                Return 0.17
        End Select

        Return Nothing
    End Function
    ''' <summary>
    ''' Pairs with GetRsiValue for the same type. Ground-contact types return 0, and an unlisted
    ''' type also returns 0 through Return Nothing.
    ''' </summary>
    Public Function GetRseValue(pConstructionType As ENUMConstructionType) As Single
        Select Case pConstructionType
            Case ENUMConstructionType.EXTERNAL_WALL
                Return 0.04
            Case ENUMConstructionType.EXTERNAL_WALL_REAR_VENTILATED
                Return 0.13
            Case ENUMConstructionType.EXTERNAL_WALL_TO_EARTH
                Return 0
            Case ENUMConstructionType.GROUND_FLOOR
                Return 0
            Case ENUMConstructionType.INTERMEDIATE_FLOOR_HEATFLOW_DOWNWARDS
                Return 0.17
            Case ENUMConstructionType.INTERMEDIATE_FLOOR_HEATFLOW_UPWARDS
                Return 0.1
            Case ENUMConstructionType.INTERMEDIATE_FLOOR_NO_HEATFLOW
                Return 0.13
            Case ENUMConstructionType.INTERNAL_WALL
                Return 0.13
            Case ENUMConstructionType.ROOF
                Return 0.04
            Case ENUMConstructionType.ROOF_REAR_VENTILATED
                Return 0.1
            Case ENUMConstructionType.SLAB_OVER_THOROUGHFARE
                Return 0.04
        End Select
        Return Nothing
    End Function


    ''' <summary>
    ''' The array is passed ByRef because it may be created or resized, and the caller's variable
    ''' must see the new array. A Nothing array becomes a one-element array. An empty array gets one
    ''' element through the append branch, because the search loop runs zero times.
    ''' </summary>
    Public Sub AddGenericParameterGeneric(ByRef pGenericParameters As ECTGeometryGenericParameter(), pECTGenericGeometryParameter As ECTGeometryGenericParameter)
        If pGenericParameters Is Nothing Then
            ReDim pGenericParameters(0)
            pGenericParameters(UBound(pGenericParameters)) = pECTGenericGeometryParameter
        Else
            Dim i As Integer
            Dim ii As Integer = -1
            ' No early exit, so with duplicate IDs in the array the last match is the one updated.
            For i = 0 To UBound(pGenericParameters)
                If pECTGenericGeometryParameter.UniqueID = pGenericParameters(i).UniqueID Then
                    ii = i
                End If
            Next

            ' Worked case: with IDs A and B present, adding B with value 5 overwrites only B's
            ' Value and keeps the length at 2, while adding C grows the array to 3. ReDim Preserve
            ' copies the array on each append.
            If ii = -1 Then
                ReDim Preserve pGenericParameters(UBound(pGenericParameters) + 1)
                pGenericParameters(UBound(pGenericParameters)) = pECTGenericGeometryParameter
            Else
                pGenericParameters(ii).Value = pECTGenericGeometryParameter.Value
            End If

        End If
    End Sub


    ''' <summary>
    ''' Rebuilds DummyMaterial each time it is called, replacing any earlier instance.
    ''' </summary>
    Public Sub InitGlobals()

        DummyMaterial = New ECTMaterial
        DummyMaterial.Name = "Dummy Baustoff"
        DummyMaterial.UniqueID = DummyMaterialUniqueID
        DummyMaterial.Addons.Display.texturename = "DirektUText.emf"

    End Sub

End Module
