''' <summary>
''' Holds the path placeholders used in stored paths and resolves them against real folders. The
''' constructor fills DefinedPaths from special folders, the constructor arguments and a registry
''' lookup. It then builds the texture helper with this instance, and ExtractPath later substitutes
''' every defined placeholder into a given path.
''' </summary>
Public Class BelriVanGlobals


    Private TexturesValue As gGlobalTexturesC
    Public DefinedPaths As Dictionary(Of String, String)

    Public Const TEXTUREPATH As String = "$$TEXTUREPATH$$"
    Public Const QUAVOLIOPATH As String = "$$QUAVOLIODBPATH$$"
    Public Const CATALOGUESPATH As String = "$$CATALOGUESPATH$$"
    Public Const CATALOGUEPATH As String = "$$CATALOGUEPATH$$"
    Public Const USERDOCUMENTSPATH As String = "$$USERDOCUMENTSPATH$$"
    Public Const COMMONDOCUMENTSPATH As String = "$$COMMONDOCUMENTSPATH$$"
    Public Const PROJECTPATH As String = "$$PROJECTPATH$$"


    Public ReadOnly Property Textures As gGlobalTexturesC
        Get
            Return TexturesValue
        End Get
    End Property


    ''' <summary>
    ''' The whole input is uppercased first so placeholders match in any case, and the result stays
    ''' uppercase apart from the inserted values. For example, with PROJECTPATH set to "C:\Prj",
    ''' "$$projectpath$$\a.txt" becomes "C:\Prj\A.TXT". A placeholder not in the dictionary is left
    ''' in place.
    ''' </summary>
    Public Function ExtractPath(pPath As String) As String
        Dim pString As String = pPath.ToUpper
        For Each pItem In DefinedPaths
            pString = pString.Replace(pItem.Key, pItem.Value)
        Next
        Return pString
    End Function


    Sub New(pTexturePath As String, pCataloguesPath As String, pPrjPath As String)


        DefinedPaths = New Dictionary(Of String, String)
        DefinedPaths = New Dictionary(Of String, String)
        DefinedPaths.Add(COMMONDOCUMENTSPATH, System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData))
        DefinedPaths.Add(USERDOCUMENTSPATH, System.Environment.GetFolderPath(Environment.SpecialFolder.Personal))
        DefinedPaths.Add(PROJECTPATH, pPrjPath)

        Dim pQuavolioPath As String = ""
        Try
            ' A missing key makes OpenSubKey return Nothing, so GetValue throws and the Catch
            ' yields "". A missing value returns Nothing, which compares equal to "" below. Either
            ' case falls back to the local-machine key.
            pQuavolioPath = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\QUAVOLIO\QUAVOLIO").GetValue("datenbankpfad")
        Catch
            pQuavolioPath = ""
        End Try

        If pQuavolioPath = "" Then
            Try
                pQuavolioPath = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\QUAVOLIO\QUAVOLIO").GetValue("datenbankpfad")
            Catch
                pQuavolioPath = ""
            End Try
        End If

        ' QUAVOLIOPATH is added only when found, so ExtractPath leaves that placeholder in the
        ' text. TEXTUREPATH and CATALOGUESPATH are always added, possibly as "", which removes
        ' their placeholder.
        If pQuavolioPath <> "" Then
            DefinedPaths.Add(QUAVOLIOPATH, pQuavolioPath & "\")
        End If

        ' An explicit argument wins and is uppercased. The registry fallback is used only if its
        ' folder exists on disk.
        If pTexturePath <> "" Then
            DefinedPaths.Add(TEXTUREPATH, pTexturePath.ToUpper)
        Else
            If pQuavolioPath <> "" And My.Computer.FileSystem.DirectoryExists(pQuavolioPath & "\catalogue\TEXTURES\") Then
                DefinedPaths.Add(TEXTUREPATH, pQuavolioPath & "\catalogue\TEXTURES\")
            Else
                DefinedPaths.Add(TEXTUREPATH, "")
            End If
        End If

        If pCataloguesPath <> "" Then
            DefinedPaths.Add(CATALOGUESPATH, pCataloguesPath.ToUpper)
        Else
            If pQuavolioPath <> "" And My.Computer.FileSystem.DirectoryExists(pQuavolioPath & "\catalogue\") Then
                DefinedPaths.Add(CATALOGUESPATH, pQuavolioPath & "\catalogue\")
            Else
                DefinedPaths.Add(CATALOGUESPATH, "")
            End If
        End If

        ' Created last, after every dictionary entry is in place, so anything it reads from this
        ' instance during construction sees the full set.
        TexturesValue = New gGlobalTexturesC(Me)

    End Sub

End Class
