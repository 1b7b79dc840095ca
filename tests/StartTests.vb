Imports System.IO
Imports Microsoft.Win32
Imports Xunit

Public Class StartTests
    Inherits AddInTests

    <Fact>
    Public Sub WithoutThePublisherKeyNothingIsWritten()
        Start()
        ' Without the machine key under Software\CyvoZa, Start must leave the user hive untouched,
        ' not even creating an empty key.
        Assert.Null(Registry.CurrentUser.OpenSubKey("Software\CyvoZa"))
    End Sub

    ''' <summary>
    ''' The recorded version need not equal Word's: at 16.0, build 10826 keeps "16.0" but build
    ''' 10827 gives "17.0", and the 15.0 row also expects "17.0".
    ''' </summary>
    <Theory>
    <InlineData("16.0", "16.0.10826.20000", "16.0")>
    <InlineData("16.0", "16.0.10827.20000", "17.0")>
    <InlineData("15.0", "15.0.4420.1017", "17.0")>
    Public Sub OfficeVersionIsRecorded(version As String, build As String, expected As String)
        ' Creating this machine key is the precondition for Start writing any user values; it is
        ' closed at once so only its existence matters.
        Registry.LocalMachine.CreateSubKey("Software\CyvoZa\Add-in Manager Word").Close()
        Word.Version = version
        Word.Build = build
        Start()
        Assert.Equal(expected, UserValue("OfficeVersion"))
    End Sub

    <Fact>
    Public Sub UserFoldersDefaultToDocumentsAndWordsTemplates()
        Registry.LocalMachine.CreateSubKey("Software\CyvoZa\Add-in Manager Word").Close()
        Word.Options.DefaultFilePath(Microsoft.Office.Interop.Word.WdDefaultFilePath.wdUserTemplatesPath) = "/word/templates/"
        Start()
        ' zPath is built from the profile folder plus "\Documents\", while zUserTemplates copies
        ' Word's templates option unchanged.
        Assert.Equal(Profile & "\Documents\", UserValue("zPath"))
        Assert.Equal("/word/templates/", UserValue("zUserTemplates"))
    End Sub

    <Fact>
    Public Sub WithoutWordsTemplatesPathAppDataTemplatesIsRecorded()
        Registry.LocalMachine.CreateSubKey("Software\CyvoZa\Add-in Manager Word").Close()
        Word.Options.DefaultFilePath(Microsoft.Office.Interop.Word.WdDefaultFilePath.wdUserTemplatesPath) = ""
        Start()
        ' When Word reports an empty templates path, the fallback is under AppData and ends in a
        ' backslash.
        Assert.Equal(AppData & "\Microsoft\Templates\", UserValue("zUserTemplates"))
    End Sub

    <Fact>
    Public Sub UserFoldersAlreadySetAreKept()
        Registry.LocalMachine.CreateSubKey("Software\CyvoZa\Add-in Manager Word").Close()
        ' Values already present are kept as they are, slashes included, rather than rebuilt.
        SetUserValue("zPath", "/mine/docs")
        SetUserValue("zUserTemplates", "/mine/templates\")
        Start()
        Assert.Equal("/mine/docs", UserValue("zPath"))
        Assert.Equal("/mine/templates\", UserValue("zUserTemplates"))
    End Sub

    <Fact>
    Public Sub AddInIsListedFromAddinsAndInstalledWithLoadBehavior3()
        Dim install = Register("LeaderGuide Pro", loadBehavior:=3)
        ' With the file in both folders, the Addins copy wins and only one entry is listed.
        Write(install & "Addins/Product.dotm")
        Write(install & "Templates/Product.dotm")
        Start()
        Assert.Equal(1, Word.AddIns.Count)
        ' The path holds the lower-cased product name and a 7.0 folder; load behaviour 3 makes it
        ' installed.
        Assert.Equal("\CyvoZa\leaderguide pro\7.0\Addins", Word.AddIns(1).Path)
        Assert.True(Word.AddIns(1).Installed)
    End Sub

    <Fact>
    Public Sub AddInFromTemplatesReplacesTheEntryFromAnotherFolder()
        Dim install = Register("Scripter", loadBehavior:=2)
        Write(install & "Templates/Product.dotm")
        Write("/CyvoZa/old/Product.dotm")
        Write("/CyvoZa/old/Other.dotm")
        ' The stale Product.dotm entry is dropped and the Templates copy is appended after
        ' Other.dotm; load behaviour 2 leaves it uninstalled.
        Word.AddIns.Add("/CyvoZa/old/Product.dotm", True)
        Word.AddIns.Add("/CyvoZa/old/Other.dotm", True)
        Start()
        Assert.Equal(2, Word.AddIns.Count)
        Assert.Equal("Other.dotm", Word.AddIns(1).Name)
        Assert.Equal("Product.dotm", Word.AddIns(2).Name)
        Assert.Equal("\CyvoZa\scripter\7.0\Templates", Word.AddIns(2).Path)
        Assert.False(Word.AddIns(2).Installed)
    End Sub

    <Fact>
    Public Sub AddInIsRemovedWhenTheInstallHoldsNeitherFile()
        ' The install has no Product.dotm, so the old entry is removed.
        Register("Scripter")
        Write("/CyvoZa/old/Product.dotm")
        Word.AddIns.Add("/CyvoZa/old/Product.dotm", True)
        Start()
        Assert.Equal(0, Word.AddIns.Count)
    End Sub
End Class
