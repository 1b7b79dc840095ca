Imports System.IO
Imports Xunit

''' <summary>
''' UpdateCustomCollections on the user's MASTER folder of a product whose install has a MASTER
''' folder, so that the start sets the collection paths.
''' </summary>
Public Class CustomCollectionTests
    Inherits AddInTests

    ''' <summary>
    ''' The path uses the lower-cased product name, matching the key name as it reaches the add-in
    ''' under Mono. Custom is the UI folder of one user-made collection, "Custom A".
    ''' </summary>
    Private Shared ReadOnly Master As String = AppData & "/CyvoZa/leaderguide pro/7.0/MASTER/"
    Private Shared ReadOnly Custom As String = Master & "Custom A/UI/"
    Private ReadOnly AddIn As LDT.ThisAddIn

    Public Sub New()
        ' ProductMasters 0 lets the start set the collection paths but copy nothing. The install's
        ' MASTER folder must exist before Start. Writing the files after Start leaves the user's
        ' MASTER holding only what this constructor writes.
        Directory.CreateDirectory(Register("LeaderGuide Pro", masters:=0) & "MASTER")
        AddIn = Start()
        ' Default and Office365Colors are the built-in sources. The tests expect some Default
        ' files to spread into the custom collection, but not every one.
        Write(Master & "Default/TemplateDesign_EmptyWorkFile.txt", "empty")
        Write(Master & "Default/UI/MY/Custom_TemplateDesign_Sample.txt", "sample")
        Write(Master & "Default/UI/MY/DefaultOnly.txt")
        Write(Master & "Default/UI/Temp/Work.txt", "temp")
        Write(Master & "Default/UI/LGPro_MY_Script_Icons.ini", "[Icons]" & vbLf & "Script=Default")
        Write(Master & "Office365Colors/UI/LGPro_CB.ini", "[ILT Blocks]" & vbLf & "Count=1" & vbLf & "[Custom Blocks]" & vbLf & "Count=0" &
              vbLf & "[Other Blocks]" & vbLf & "Count=0" & vbLf & "[Module Page Blocks]" & vbLf & "Count=0")
        ' The custom collection's own edits. Mine.txt must survive, and Pic13File in LGPro_CB.ini
        ' must be kept while Count is raised. Each LGPro file among the seven gets
        ' ClkBundle1=Edited, which the patch is expected to replace, while Other.ini must keep it.
        Write(Custom & "MY/Mine.txt", "mine")
        Write(Custom & "LGPro_CB.ini", "[ILT Blocks]" & vbLf & "Count=13" & vbLf & "Pic13File=zBlk_Thirteen")
        Write(Custom & "LGPro_BI_Img.ini", "[Content Blocks]" & vbLf & "zLGPIconTrainerNote=zBlk_Trainer")
        Write(Custom & "LGPro_MY_Script_Icons.ini", "[Icons]" & vbLf & "Script=Mine")
        For Each name In {"LGPro_Col_3_Shd.ini", "LGPro_RI_Img.ini", "LGPro_RI_Nme.ini", "LGPro_RI_ShowLabel.ini", "LGPro_RI_Tip.ini", "LGPro_RI_Vis.ini", "Other.ini"}
            Write(Custom & name, "[Content Blocks]" & vbLf & "ClkBundle1=Edited")
        Next
    End Sub

    ''' <summary>
    ''' Lists every file under the named MASTER subfolders, sorted by path, as "path=content" lines.
    ''' Two snapshots are equal only if no file was added, removed or changed. Snapshot("") covers
    ''' the whole MASTER folder.
    ''' </summary>
    Private Shared Function Snapshot(ParamArray folders As String()) As String
        Dim files = folders.SelectMany(Function(folder) Directory.GetFiles(Master & folder, "*", SearchOption.AllDirectories)).OrderBy(Function(f) f)
        Return String.Join(vbLf, files.Select(Function(f) f & "=" & File.ReadAllText(f)))
    End Function

    <Fact>
    Public Sub CustomCollectionGetsDefaultsFilesAndItsUiFilesPatched()
        AddIn.UpdateCustomCollections(True, Master)

        Assert.Equal("mine", File.ReadAllText(Custom & "MY/Mine.txt"))
        Assert.Equal("sample", File.ReadAllText(Custom & "MY/Custom_TemplateDesign_Sample.txt"))
        ' DefaultOnly.txt sits in the same Default UI/MY folder as the sample, yet it must not
        ' arrive, so the copy takes only some files from that folder.
        Assert.False(File.Exists(Custom & "MY/DefaultOnly.txt"))
        Assert.Equal("temp", File.ReadAllText(Custom & "Temp/Work.txt"))
        ' The empty work file lands at the collection's root, beside UI, not inside UI.
        Assert.Equal("empty", File.ReadAllText(Master & "Custom A/TemplateDesign_EmptyWorkFile.txt"))

        Dim blocks = Custom & "LGPro_CB.ini"
        ' LGPro_CB.ini goes from an ILT Count of 13 to 27, with entries up to Pic27 added. VILT
        ' Blocks (Count 16) and a Bundles section are created, and the user's Pic13File stays.
        Assert.Equal({"27", "Custom 1", "zLGPIconC2", "ClkCustom3", "zBlk_zLGPIconC1"},
                     {Ini(blocks, "ILT Blocks", "Count"), Ini(blocks, "ILT Blocks", "Pic25Name"), Ini(blocks, "ILT Blocks", "Pic26Style"), Ini(blocks, "ILT Blocks", "Pic27Clik"), Ini(blocks, "ILT Blocks", "Pic27File")})
        Assert.Equal({"16", "Custom 4", "zLGPIconC6"}, {Ini(blocks, "VILT Blocks", "Count"), Ini(blocks, "VILT Blocks", "Pic14Name"), Ini(blocks, "VILT Blocks", "Pic16Style")})
        Assert.Equal({"Nothing Assigned", "Nothing", ""}, {Ini(blocks, "Bundles", "BundleDesc6"), Ini(blocks, "Bundles", "BundleFile6"), Ini(blocks, "Bundles", "BundleStyle6")})
        Assert.Equal("zBlk_Thirteen", Ini(blocks, "ILT Blocks", "Pic13File"))

        ' The entry keyed zLGPIconTrainerNote is expected to reappear under zLGPIconInfo with the
        ' same value. zLGPIconPicHolder takes the value the user gave Pic13File in LGPro_CB.ini.
        Assert.Equal("zBlk_Trainer", Ini(Custom & "LGPro_BI_Img.ini", "Content Blocks", "zLGPIconInfo"))
        Assert.Equal("zBlk_Thirteen", Ini(Custom & "LGPro_BI_Img.ini", "Content Blocks", "zLGPIconPicHolder"))
        Assert.Equal("16777215", Ini(Custom & "LGPro_Col_3_Shd.ini", "Content Blocks", "zLGPIconInfo"))
        Assert.Equal("Nothing", Ini(Custom & "LGPro_Col_3_Shd.ini", "Content Blocks", "zLGPIconPicHolder"))
        ' The script icon file takes Default's value, not the user's "Mine".
        Assert.Equal("Default", Ini(Custom & "LGPro_MY_Script_Icons.ini", "Icons", "Script"))
        Assert.Equal({"LGP17_Nbr01", "LGP24_Compass"}, {Ini(Custom & "LGPro_RI_Img.ini", "Content Blocks", "ClkBundle1"), Ini(Custom & "LGPro_RI_Img.ini", "Content Blocks", "ClkNavPane")})
        Assert.Equal({"Content Bundle", "Close Bundles Ribbon"}, {Ini(Custom & "LGPro_RI_Nme.ini", "Content Blocks", "ClkBundle1"), Ini(Custom & "LGPro_RI_Nme.ini", "Content Blocks", "CloseBundlesRibbon")})
        Assert.Equal("False", Ini(Custom & "LGPro_RI_ShowLabel.ini", "Controls", "ClkNavPane"))
        Assert.Equal("Nothing Currently Assigned", Ini(Custom & "LGPro_RI_Tip.ini", "Content Blocks", "ClkBundle6"))
        Assert.Equal("True", Ini(Custom & "LGPro_RI_Vis.ini", "Content Blocks", "ClkBundle1"))
        Assert.Equal("[Content Blocks]" & vbLf & "ClkBundle1=Edited", File.ReadAllText(Custom & "Other.ini"))
    End Sub

    <Fact>
    Public Sub BuiltInsOldFoldersAndFoldersWithoutUiAreLeftAlone()
        ' Built-ins, an "Old Custom" folder and a collection without a UI folder each get a file
        ' the patch would rewrite in a custom collection.
        For Each folder In {"Elegant/UI/", "Office365Refer/UI/", "Old Custom/UI/", "Custom B/"}
            Write(Master & folder & "LGPro_RI_Vis.ini", "[Content Blocks]" & vbLf & "ClkBundle1=Edited")
        Next
        ' The snapshot also covers Default and Office365Colors, so reading them as sources must
        ' leave them unchanged.
        Dim untouched = {"Default", "Office365Colors", "Elegant", "Office365Refer", "Old Custom", "Custom B"}
        Dim before = Snapshot(untouched)
        AddIn.UpdateCustomCollections(True, Master)
        Assert.Equal(before, Snapshot(untouched))
    End Sub

    <Fact>
    Public Sub ASecondCallGivesTheSameFiles()
        ' The patch must be repeatable. A second run over patched files yields identical files, so
        ' counts and added entries, such as ILT Count 27, must not grow again.
        AddIn.UpdateCustomCollections(True, Master)
        Dim first = Snapshot("")
        AddIn.UpdateCustomCollections(True, Master)
        Assert.Equal(first, Snapshot(""))
    End Sub
End Class
