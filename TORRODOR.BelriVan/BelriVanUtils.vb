' Provides COM-visible lookup helpers that find a material, construction or window/door in a
' document, or a unit or area in a geometry, by UniqueID. Each helper scans its list in order and
' stops at the first match. A lookup costs one pass over the list, so calling these inside a loop
' over another list scales with the product of both lengths.
Imports System.Runtime.InteropServices


<ComClass(BelriVanUtils.ClassId, BelriVanUtils.InterfaceId, BelriVanUtils.EventsId)> _
Public Class BelriVanUtils

    Public Const ClassId As String = "F7EC31E2-57B4-4344-BC56-E3D3DF8831DF"
    Public Const InterfaceId As String = "19052DA3-D671-48E8-B3C4-F29ABB7480C2"
    Public Const EventsId As String = "85EA638A-E455-4B1A-983D-09A77B57EA8A"


    ''' <summary>
    ''' Linear search where the first match wins. Returns Nothing when nothing matches or the list
    ''' is Nothing. pBelriVan itself must not be Nothing. Under the default Option Compare
    ''' Binary, the ID comparison is case-sensitive.
    ''' </summary>
    Public Function FindMaterialByUniqueID(ByVal pBelriVan As BelriVan, ByVal pUniqueID As String) As ECTMaterial
        Dim pECTMaterial As ECTMaterial = Nothing
        If pBelriVan.ECTMaterials IsNot Nothing Then
            For Each pECTM As ECTMaterial In pBelriVan.ECTMaterials
                If (pECTM.UniqueID = pUniqueID) Then
                    pECTMaterial = pECTM
                    Exit For
                End If
            Next
        End If
        Return pECTMaterial
    End Function

    ''' <summary>
    ''' Works like the material lookup, over ECTConstructions. A Nothing list or an absent ID gives
    ''' Nothing.
    ''' </summary>
    Public Function FindECTConstructionByUniqueID(pBelriVan As BelriVan, ByVal pUniqueID As String) As ECTConstruction
        Dim pECTConstruction As ECTConstruction = Nothing
        If pBelriVan.ECTConstructions IsNot Nothing Then
            For Each pECTC As ECTConstruction In pBelriVan.ECTConstructions
                If (pECTC.UniqueID = pUniqueID) Then
                    pECTConstruction = pECTC
                    Exit For
                End If
            Next
        End If
        Return pECTConstruction
    End Function

    ''' <summary>
    ''' Same first-match scan over ECTWindowDoors, and Nothing on no match.
    ''' </summary>
    Public Function FindECTWindowDoorByUniqueID(pBelriVan As BelriVan, ByVal pUniqueID As String) As ECTWindowDoor
        Dim pECTWindowDoor As ECTWindowDoor = Nothing
        If pBelriVan.ECTWindowDoors IsNot Nothing Then
            For Each pECTWD As ECTWindowDoor In pBelriVan.ECTWindowDoors
                If (pECTWD.UniqueID = pUniqueID) Then
                    pECTWindowDoor = pECTWD
                    Exit For
                End If
            Next
        End If
        Return pECTWindowDoor
    End Function

    ''' <summary>
    ''' Scans a geometry, not a document. pECTGeometry must not be Nothing, and a Nothing unit list
    ''' yields Nothing.
    ''' </summary>
    Public Function FindECTGeometryUnitByUniqueID(pECTGeometry As ECTGeometry, ByVal pUniqueID As String) As ECTGeometryUnit
        Dim pECTGeometryUnit As ECTGeometryUnit = Nothing
        If pECTGeometry.ECTGeometryUnits IsNot Nothing Then
            For Each pECTGU As ECTGeometryUnit In pECTGeometry.ECTGeometryUnits
                If (pECTGU.UniqueID = pUniqueID) Then
                    pECTGeometryUnit = pECTGU
                    Exit For
                End If
            Next
        End If
        Return pECTGeometryUnit
    End Function

    ''' <summary>
    ''' Same scan over ECTGeometryAreas, first match returned, otherwise Nothing.
    ''' </summary>
    Public Function FindECTGeometryAreaByUniqueID(pECTGeometry As ECTGeometry, ByVal pUniqueID As String) As ECTGeometryArea
        Dim pECTGeometryArea As ECTGeometryArea = Nothing
        If pECTGeometry.ECTGeometryAreas IsNot Nothing Then
            For Each pECTGA As ECTGeometryArea In pECTGeometry.ECTGeometryAreas
                If (pECTGA.UniqueID = pUniqueID) Then
                    pECTGeometryArea = pECTGA
                    Exit For
                End If
            Next
        End If
        Return pECTGeometryArea
    End Function


End Class
