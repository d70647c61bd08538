Imports System.Windows.Media
Imports System.Windows.Media.Media3D

Partial Public Class ECTConstruction

    ''' <summary>
    ''' Extrudes every material polygon of the layer (X/Y, in metres) by the layer's thickness,
    ''' from OffsetZ upwards, textured with the material's texture. When a mapping container is
    ''' given, the layer's group is stored in it as key, with the layer as value.
    ''' </summary>
    Private Function CreateLayerGeometryModel3D(ByVal pGlobals As BelriVanGlobals, ByVal pBelriVan As BelriVan, ByVal pLayer As ECTConstructionAddonsLayer, ByVal OffsetX As Single, ByVal OffsetY As Single, ByVal OffsetZ As Single, ByVal TextureRot As gGlobalTexturesC.gGlobalTextureRotENUM, ByVal pName As String, ByVal pLayer_Model3DGroupMappingContainer As Hashtable) As Model3D
        Dim group As New Model3DGroup
        For Each layerMaterial As ECTConstructionAddonsLayersMaterial In pLayer.Materials
            If layerMaterial.Polygon Is Nothing OrElse layerMaterial.Polygon.Length < 3 Then Continue For
            Dim mesh As New MeshGeometry3D
            Dim n As Integer = layerMaterial.Polygon.Length
            For Each z As Single In {OffsetZ, OffsetZ + pLayer.Thickness}
                For Each p As ECTPolygonPoint In layerMaterial.Polygon
                    mesh.Positions.Add(New Point3D(OffsetX + p.X, OffsetY + p.Y, z))
                    mesh.TextureCoordinates.Add(New System.Windows.Point(p.X, p.Y))
                Next
            Next
            ' Both faces as fans, then the sides as two triangles per edge.
            For i As Integer = 1 To n - 2
                For Each index As Integer In {0, i + 1, i, n, n + i, n + i + 1}
                    mesh.TriangleIndices.Add(index)
                Next
            Next
            For i As Integer = 0 To n - 1
                Dim j As Integer = (i + 1) Mod n
                For Each index As Integer In {i, j, n + j, i, n + j, n + i}
                    mesh.TriangleIndices.Add(index)
                Next
            Next
            Dim texture As String = ""
            Dim material As ECTMaterial = BelriVanM.gBelriVanUtils.FindMaterialByUniqueID(pBelriVan, layerMaterial.MaterialUniqueID)
            If material IsNot Nothing AndAlso material.Addons.Display IsNot Nothing Then texture = material.Addons.Display.texturename
            Dim surface As New DiffuseMaterial(pGlobals.Textures.GetTextureBrush(texture, TextureRot))
            group.Children.Add(New GeometryModel3D(mesh, surface) With {.BackMaterial = surface})
        Next
        If pLayer_Model3DGroupMappingContainer IsNot Nothing Then
            pLayer_Model3DGroupMappingContainer(group) = pLayer
        End If
        Return group
    End Function

End Class
