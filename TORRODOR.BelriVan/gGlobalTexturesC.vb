Imports System.IO

''' <summary>
''' The textures of the 3D rendering: a material's texturename is a file below $$TEXTUREPATH$$.
''' Brushes are made on first use and kept; no WPF type is touched before that, so the class
''' can be created where WPF does not run.
''' </summary>
Public Class gGlobalTexturesC

    Public Enum gGlobalTextureRotENUM
        gGlobalTextureRotH = 0
        gGlobalTextureRotV = 1
    End Enum

    Private ReadOnly mGlobals As BelriVanGlobals
    Private ReadOnly mBrushes As New Hashtable

    Public Sub New(pGlobals As BelriVanGlobals)
        mGlobals = pGlobals
    End Sub

    ''' <summary>
    ''' The texture as a tiling brush, turned by 90 degrees for vertical constructions. A missing
    ''' texture file gives a plain grey brush.
    ''' </summary>
    Public Function GetTextureBrush(pTextureName As String, pRot As gGlobalTextureRotENUM) As System.Windows.Media.Brush
        Dim key As String = pTextureName & "|" & pRot.ToString()
        If Not mBrushes.ContainsKey(key) Then
            Dim file As String = mGlobals.ExtractPath(BelriVanGlobals.TEXTUREPATH & pTextureName)
            Dim brush As System.Windows.Media.Brush
            If pTextureName <> "" AndAlso System.IO.File.Exists(file) Then
                Dim image As New System.Windows.Media.ImageBrush(New System.Windows.Media.Imaging.BitmapImage(New Uri(file)))
                image.TileMode = System.Windows.Media.TileMode.Tile
                image.ViewportUnits = System.Windows.Media.BrushMappingMode.Absolute
                image.Viewport = New System.Windows.Rect(0, 0, 1, 1)
                If pRot = gGlobalTextureRotENUM.gGlobalTextureRotV Then
                    image.Transform = New System.Windows.Media.RotateTransform(90)
                End If
                brush = image
            Else
                brush = System.Windows.Media.Brushes.LightGray
            End If
            mBrushes(key) = brush
        End If
        Return mBrushes(key)
    End Function

End Class
