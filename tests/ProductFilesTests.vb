Imports System.IO
Imports Xunit

''' <summary>
''' Each product's user files, set up by LoadProductFiles in one branch per product name.
''' </summary>
Public Class ProductFilesTests
    Inherits AddInTests

    ''' <summary>
    ''' Install gives each built-in a Version.txt of "new", so tests can tell a fresh copy from a
    ''' user's "old" file or a backup.
    ''' </summary>
    Private Shared ReadOnly Collections As String() = {"Default", "Elegant", "Modern", "Narrow", "Office365Colors", "Office365Cyan", "Office365Grey", "Office365LtBlue", "Office365Mono", "Office365Refer"}
    ''' <summary>
    ''' Files the ID collection shares with Default; the tests expect these refreshed from Default.
    ''' </summary>
    Private Shared ReadOnly SharedFiles As String() = {"LDT_Audit_Reference.docx", "QuickStart.docx", "QuickStart.pdf", "LDT_Activity_Content_Blocks.ini", "LDT_Instructional_Content_Activities.txt"}

    ''' <summary>
    ''' Registers the product and installs a MASTER folder with every built-in collection, each
    ''' holding Version.txt "new", and Support. Answers the install's MASTER folder.
    ''' </summary>
    Private Shared Function Install(product As String, Optional minor As String = "7.1", Optional masters As Integer = 0) As String
        ' masters defaults to 0 here, unlike Register's 3. The start then copies nothing, and
        ' copying happens in LoadProductFiles, which sets LoadMasters to 3. Pass 3 to have Start
        ' copy.
        Dim master = Register(product, minor, masters:=masters) & "MASTER/"
        For Each name In Collections
            Write(master & name & "/Version.txt", "new")
        Next
        ' The same four-section block list at count 0 that CustomCollectionTests installs for
        ' Office365Colors.
        Write(master & "Office365Colors/UI/LGPro_CB.ini", "[ILT Blocks]" & vbLf & "Count=0" & vbLf & "[Custom Blocks]" & vbLf & "Count=0" &
              vbLf & "[Other Blocks]" & vbLf & "Count=0" & vbLf & "[Module Page Blocks]" & vbLf & "Count=0")
        ' Support sits beside MASTER, and tests reach the user's copy through "../Support/".
        Write(master & "Support/LGPro Icons.xlsx", "new")
        Return master
    End Function

    ''' <summary>
    ''' The user's copy of a product's MASTER folder under ApplicationData, with the lower-cased
    ''' name and major 7.0.
    ''' </summary>
    Private Shared Function UserMaster(product As String) As String
        Return AppData & "/CyvoZa/" & product.ToLower() & "/7.0/MASTER/"
    End Function

    ''' <summary>
    ''' Subkey under the user's publisher key, lower-cased as under Mono; for example, "Other Tool"
    ''' gives "\other tool\7.0".
    ''' </summary>
    Private Shared Function ProductKey(product As String) As String
        Return "\" & product.ToLower() & "\7.0"
    End Function

    <Fact>
    Public Sub MasterAndOnlinePathsDefaultAndAreKept()
        Install("Other Tool")
        Start()
        ' The defaults are joined with "\" even under Mono. The master path lies under
        ' ApplicationData, and the online path starts at the root.
        Assert.Equal(AppData & "\CyvoZa\other tool\7.0\", UserValue("DORLETOR_MasterPath", ProductKey("Other Tool")))
        Assert.Equal("\CyvoZa\other tool\7.0\QLM\Release\", UserValue("DORLETOR_OnlinePath", ProductKey("Other Tool")))
        ' Values the user has set must survive a second start rather than be reset to the
        ' defaults.
        SetUserValue("DORLETOR_MasterPath", "/mine/", ProductKey("Other Tool"))
        SetUserValue("DORLETOR_OnlinePath", "/online/", ProductKey("Other Tool"))
        Start()
        Assert.Equal("/mine/", UserValue("DORLETOR_MasterPath", ProductKey("Other Tool")))
        Assert.Equal("/online/", UserValue("DORLETOR_OnlinePath", ProductKey("Other Tool")))
    End Sub

    <Fact>
    Public Sub NothingIsCopiedWithoutAnInstalledMasterOrWithProductMastersNot3()
        ' Tool A has ProductMasters 3 but no installed MASTER. Tool B has a MASTER but
        ' ProductMasters 2. Either lack keeps the start from creating the user's folder.
        Register("Tool A", masters:=3)
        Install("Tool B", masters:=2)
        Start()
        Assert.False(Directory.Exists(UserMaster("Tool A")))
        Assert.False(Directory.Exists(UserMaster("Tool B")))
    End Sub

    <Fact>
    Public Sub OtherProductsGetWritersAndTempWhereTheUserLacksThem()
        ' masters 3 makes Start itself copy. Lower-cased key names send this product down
        ' LoadProductFiles' last branch.
        Dim master = Install("Other Tool", masters:=3)
        Write(master & "Writers/Writers.txt", "new")
        Write(master & "Temp/Temp.txt", "new")
        ' The user already has Temp, so the install's Temp.txt must not be merged in, while the
        ' missing Writers folder is copied whole.
        Write(UserMaster("Other Tool") & "Temp/Mine.txt", "mine")
        Start()
        Assert.Equal("new", File.ReadAllText(UserMaster("Other Tool") & "Default/Version.txt"))
        Assert.Equal("new", File.ReadAllText(UserMaster("Other Tool") & "Writers/Writers.txt"))
        Assert.Equal("mine", File.ReadAllText(UserMaster("Other Tool") & "Temp/Mine.txt"))
        Assert.False(File.Exists(UserMaster("Other Tool") & "Temp/Temp.txt"))
        ' Of the built-ins, only Default is copied for such a product. AppVersion records the
        ' installed Minor Version, 7.1.
        Assert.False(Directory.Exists(UserMaster("Other Tool") & "Elegant"))
        Assert.Equal("7.1", UserValue("AppVersion", ProductKey("Other Tool")))
    End Sub

    ''' <summary>
    ''' The first run has no AppVersion yet, so it also takes the update, whose section names
    ''' Support alone.
    ''' </summary>
    <Fact>
    Public Sub LeaderGuideProFirstRunCopiesTheBuiltInsAndCarriesThePriorMajorOver()
        ' No AppVersion is stored and masters is 0, so only the forced named branch copies, and it
        ' counts as a first run.
        Dim master = Install("LeaderGuide Pro")
        Write(master & "Default/zLGPpref.ini", "[Pref]" & vbLf & "Borders=new" & vbLf & "Objective=new" & vbLf & "TimeFGOnly=new" & vbLf & "ObjFGOnly=new")
        ' The prior major's folder uses the product's mixed-case name, which the add-in holds once
        ' LoadProductFiles sets ProductName.
        Dim prior = AppData & "/CyvoZa/LeaderGuide Pro/6.0/MASTER/"
        Write(prior & "Default/zLGPpref.ini", "[Pref]" & vbLf & "Borders=old" & vbLf & "ObjFGOnly=old")
        ' A Documents copy of the prior prefs says "documents", but Borders is expected to be
        ' "old", so the ApplicationData copy wins.
        Write(Profile & "/Documents/CyvoZa/LeaderGuide Pro/6.0/MASTER/Default/zLGPpref.ini", "[Pref]" & vbLf & "Borders=documents")
        Write(prior & "Custom A/UI/LGPro_RI_Vis.ini", "[Content Blocks]" & vbLf & "ClkBundle1=False")
        ' None of these prior folders may carry Prior.txt into the new user folder: built-ins, an
        ' "Old" folder, and a collection without UI.
        For Each folder In {"Elegant", "Modern", "Narrow", "Old Custom/UI", "Custom B"}
            Write(prior & folder & "/Prior.txt", "prior")
        Next
        ' The update section names Support alone, so the xlsx is copied and no Old Default Copy is
        ' made.
        Write(master & "ApplicationUpdate.ini", "[7.1]" & vbLf & "Support=True")
        LoadProductFiles(Start(), "LeaderGuide Pro")

        Dim user = UserMaster("LeaderGuide Pro")
        For Each name In Collections
            Assert.Equal("new", File.ReadAllText(user & name & "/Version.txt"))
        Next
        Assert.Equal("new", File.ReadAllText(user & "../Support/LGPro Icons.xlsx"))
        Assert.Equal(1, UserValue("zConvert", ProductKey("LeaderGuide Pro")))

        Dim prefs = user & "Default/zLGPpref.ini"
        ' Worked merge: new prefs hold Borders, Objective, TimeFGOnly and ObjFGOnly as "new", and
        ' the prior holds Borders and ObjFGOnly as "old". The expected result is both prior
        ' values, Objective emptied, TimeFGOnly still "new", and IncCopyright added as True.
        Assert.Equal({"old", "", "True", "old", "new"},
                     {Ini(prefs, "Pref", "Borders"), Ini(prefs, "Pref", "Objective"), Ini(prefs, "Pref", "IncCopyright"), Ini(prefs, "Pref", "ObjFGOnly"), Ini(prefs, "Pref", "TimeFGOnly")})
        ' The prior custom collection's ClkBundle1=False comes over patched to True.
        Assert.Equal("True", Ini(user & "Custom A/UI/LGPro_RI_Vis.ini", "Content Blocks", "ClkBundle1"))
        Assert.Empty(Directory.GetFiles(user, "Prior.txt", SearchOption.AllDirectories))
        Assert.False(Directory.Exists(user & "Old Default Copy"))
        Assert.Equal("7.1", UserValue("AppVersion", ProductKey("LeaderGuide Pro")))
    End Sub

    <Fact>
    Public Sub LeaderGuideProNewMinorVersionRefreshesWhatTheUpdateNames()
        ' The installed 7.2 is newer than the stored AppVersion of 7.1, so this start takes the
        ' update.
        Dim master = Install("LeaderGuide Pro", "7.2")
        ' The Boolean is concatenated as text, so each collection reads "True" only for Elegant
        ' and Default; for example, "Modern=False".
        Write(master & "ApplicationUpdate.ini", "[7.2]" & vbLf & String.Join(vbLf, Collections.Select(Function(name) name & "=" & (name = "Elegant" Or name = "Default"))) &
              vbLf & "Support=True" & vbLf & "Custom=True")
        Write(master & "Default/zLGPpref.ini", "[Pref]" & vbLf & "Borders=Thin")
        Dim user = UserMaster("LeaderGuide Pro")
        ' Old copies of three collections, plus a stale Old Elegant Copy holding Older.txt, which
        ' the new backup must replace whole.
        For Each name In {"Default", "Elegant", "Modern", "Old Elegant Copy"}
            Write(user & name & "/Version.txt", "old")
        Next
        Write(user & "Default/zLGPpref.ini", "[Pref]" & vbLf & "Borders=Thick")
        Write(user & "Old Elegant Copy/Older.txt")
        ' The current xlsx is expected to move to a name suffixed with the stored version (7.1
        ' gives "7_1"), replacing "older", and then be recopied.
        Write(user & "../Support/LGPro Icons.xlsx", "old")
        Write(user & "../Support/LGPro Icons7_1.xlsx", "older")
        Write(user & "Custom A/UI/LGPro_RI_Vis.ini", "[Content Blocks]" & vbLf & "ClkBundle1=False")
        SetUserValue("AppVersion", "7.1", ProductKey("LeaderGuide Pro"))
        Dim addIn = Start()
        LoadProductFiles(addIn, "LeaderGuide Pro")

        Assert.Equal("new", File.ReadAllText(user & "Default/Version.txt"))
        ' Named collections are backed up to "Old <name> Copy" and recopied. The user's
        ' Borders=Thick in Default's prefs survives the recopy.
        Assert.Equal("old", File.ReadAllText(user & "Old Default Copy/Version.txt"))
        Assert.Equal("Thick", Ini(user & "Default/zLGPpref.ini", "Pref", "Borders"))
        Assert.Equal("new", File.ReadAllText(user & "Elegant/Version.txt"))
        Assert.Equal("old", File.ReadAllText(user & "Old Elegant Copy/Version.txt"))
        Assert.False(File.Exists(user & "Old Elegant Copy/Older.txt"))
        ' Modern is marked False, so it keeps its old file and gets no backup.
        Assert.Equal("old", File.ReadAllText(user & "Modern/Version.txt"))
        Assert.False(Directory.Exists(user & "Old Modern Copy"))
        Assert.Equal("old", File.ReadAllText(user & "../Support/LGPro Icons7_1.xlsx"))
        Assert.Equal("new", File.ReadAllText(user & "../Support/LGPro Icons.xlsx"))
        ' Custom=True patches the user's custom collections too.
        Assert.Equal("True", Ini(user & "Custom A/UI/LGPro_RI_Vis.ini", "Content Blocks", "ClkBundle1"))
        Assert.Equal("7.2", UserValue("AppVersion", ProductKey("LeaderGuide Pro")))

        ' AppVersion is now 7.2, so a second call is no update: the user's edit stays, and Support
        ' is not replaced.
        Write(user & "Elegant/Version.txt", "edited")
        LoadProductFiles(addIn, "LeaderGuide Pro")
        Assert.Equal("edited", File.ReadAllText(user & "Elegant/Version.txt"))
        Assert.Equal("new", File.ReadAllText(user & "../Support/LGPro Icons.xlsx"))
    End Sub

    <Fact>
    Public Sub ScripterGetsTemplatesDocumentationAndItsUpdate()
        ' This product reads ScripterUpdate.ini rather than ApplicationUpdate.ini.
        Dim master = Install("Scripter", "7.2")
        Write(master & "Templates/Script.dotx", "new")
        Write(master & "Scripter Documentation.docx", "new")
        Write(master & "ScripterUpdate.ini", "[7.2]" & vbLf & "Default=True")
        Dim user = UserMaster("Scripter")
        Write(user & "Default/Version.txt", "old")
        LoadProductFiles(Start(), "Scripter")

        ' Templates and the documentation are copied into MASTER, and a folder is made under
        ' Documents. Default is backed up and recopied, as the update names it.
        Assert.Equal("new", File.ReadAllText(user & "Templates/Script.dotx"))
        Assert.Equal(1, UserValue("zConvert", ProductKey("Scripter")))
        Assert.Equal("new", File.ReadAllText(user & "Scripter Documentation.docx"))
        Assert.True(Directory.Exists(Profile & "/Documents/DORLETOR Scripter"))
        Assert.Equal("old", File.ReadAllText(user & "Old Default Copy/Version.txt"))
        Assert.Equal("new", File.ReadAllText(user & "Default/Version.txt"))
        Assert.Equal("7.2", UserValue("AppVersion", ProductKey("Scripter")))
    End Sub

    <Fact>
    Public Sub LearningDesignToolStartsItsIdCollectionFromDefault()
        Install("Learning Design Tool")
        ' The stored AppVersion equals the installed minor, so no update runs. The ID collection
        ' starts as a copy of Default, as Version.txt "new" shows.
        SetUserValue("AppVersion", "7.1", ProductKey("Learning Design Tool"))
        LoadProductFiles(Start(), "Learning Design Tool")
        Assert.Equal("new", File.ReadAllText(UserMaster("Learning Design Tool") & "ID/Version.txt"))
        Assert.Equal(1, UserValue("zConvert", ProductKey("Learning Design Tool")))
    End Sub

    ''' <summary>
    ''' The start sets up Learning Design Tool's fields and folders. LeaderGuide Pro's first run,
    ''' with a prior major, runs on them first, as when it is listed before; then Learning Design
    ''' Tool's own first run finds no prior ID collection.
    ''' </summary>
    <Fact>
    Public Sub LearningDesignToolAfterAProductWithAPriorMajorStartsItsIdCollectionFromDefault()
        Install("Learning Design Tool")
        Write(AppData & "/CyvoZa/LeaderGuide Pro/6.0/MASTER/Default/zLGPpref.ini", "[Pref]" & vbLf & "Borders=old")
        SetUserValue("AppVersion", "7.1", ProductKey("Learning Design Tool"))
        Dim addIn = Start()
        LoadProductFiles(addIn, "LeaderGuide Pro")
        ' The start created this user's MASTER. Deleting it makes the next call a first run after
        ' the other product's run on the same add-in. No prior ID collection is expected to be
        ' found.
        Directory.Delete(UserMaster("Learning Design Tool"), True)
        LoadProductFiles(addIn, "Learning Design Tool")
        Assert.Equal("new", File.ReadAllText(UserMaster("Learning Design Tool") & "ID/Version.txt"))
    End Sub

    <Fact>
    Public Sub LearningDesignToolTakesThePriorIdCollectionWithDefaultsSharedFiles()
        Dim master = Install("Learning Design Tool")
        ' The prior ID collection has old shared files and the user's Mine.txt. It is taken
        ' instead of Default, so Version.txt is absent, and its shared files are refreshed from
        ' Default.
        Dim prior = AppData & "/CyvoZa/Learning Design Tool/6.0/MASTER/ID/"
        For Each name In SharedFiles
            Write(master & "Default/" & name, "new")
            Write(prior & name, "old")
        Next
        Write(prior & "Mine.txt", "mine")
        SetUserValue("AppVersion", "7.1", ProductKey("Learning Design Tool"))
        LoadProductFiles(Start(), "Learning Design Tool")

        Dim id = UserMaster("Learning Design Tool") & "ID/"
        Assert.All(SharedFiles, Sub(name) Assert.Equal("new", File.ReadAllText(id & name)))
        Assert.Equal("mine", File.ReadAllText(id & "Mine.txt"))
        Assert.False(File.Exists(id & "Version.txt"))
    End Sub

    <Fact>
    Public Sub LearningDesignToolNewMinorVersionBacksTheIdCollectionUpAndRefreshesSharedFiles()
        Dim master = Install("Learning Design Tool", "7.2")
        ' Default=False, ID Collection=True: only ID is backed up, to Old ID Copy holding the old
        ' shared files. Its shared files are then refreshed from Default.
        Write(master & "ApplicationUpdate.ini", "[7.2]" & vbLf & "Default=False" & vbLf & "ID Collection=True")
        Dim user = UserMaster("Learning Design Tool")
        For Each name In SharedFiles
            Write(user & "Default/" & name, "new")
            Write(user & "ID/" & name, "old")
        Next
        SetUserValue("AppVersion", "7.1", ProductKey("Learning Design Tool"))
        LoadProductFiles(Start(), "Learning Design Tool")

        Assert.All(SharedFiles, Sub(name) Assert.Equal("new", File.ReadAllText(user & "ID/" & name)))
        Assert.All(SharedFiles, Sub(name) Assert.Equal("old", File.ReadAllText(user & "Old ID Copy/" & name)))
        Assert.Equal("7.2", UserValue("AppVersion", ProductKey("Learning Design Tool")))
    End Sub
End Class
