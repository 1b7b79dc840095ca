' Runs once when Word loads this add-in and prepares each product listed under the publisher's
' Add-in Manager key in HKEY_LOCAL_MACHINE. ThisAddIn_Startup calls PerformManagerDuties, which
' records the Office version and the user's folders under HKEY_CURRENT_USER. For each product
' subkey it then fills the shared per-product fields, re-registers that product's Word add-in
' through LoadAddins or RemoveAddins, and builds the collection paths that LoadProductFiles uses
' to copy MASTER collections into the user's profile. Refreshes are gated by the minor version
' stored as AppVersion and by an update ini in the install folder. UpdateCustomCollections,
' UpdateINI and TransferPriorPreferences patch collection ini files through Word's
' PrivateProfileString, and the remaining members are the VSTO wiring that sets Application and
' raises Startup.
Imports System.IO

<Microsoft.VisualStudio.Tools.Applications.Runtime.StartupObjectAttribute(0),
 Global.System.Security.Permissions.PermissionSetAttribute(Global.System.Security.Permissions.SecurityAction.Demand, Name:="FullTrust")>
Partial Public NotInheritable Class ThisAddIn
    Inherits Microsoft.Office.Tools.AddInBase

    ''' <summary>
    ''' Folder and registry name that every path below starts from. PubRegHive is built from it by a
    ''' field initializer, and initializers run in declaration order, so this field must stay
    ''' declared above PubRegHive.
    ''' </summary>
    Private Publisher As String = "CyvoZa" ' Added 20 July 2016
    ''' <summary>
    ''' Relative key used under both hives, Software\ plus the publisher name. The LocalMachine side
    ''' holds the list of installed products and the CurrentUser side holds per-user settings.
    ''' </summary>
    Private PubRegHive As String = "Software\" & Publisher
    ''' <summary>
    ''' ProductName through LoadMasters are overwritten for each product subkey in the
    ''' PerformManagerDuties loop. LoadAddins, RemoveAddins and LoadProductFiles read them rather
    ''' than taking parameters, so those methods give correct results only after the loop has filled
    ''' the fields for the current product.
    ''' </summary>
    Private ProductName As String = String.Empty
    Private ProductAddin As String = String.Empty
    ''' <summary>
    ''' Major version as text with .0 added, for example 8.0 when the registry holds 8. It names the
    ''' per-version registry key and the per-version folders.
    ''' </summary>
    Private ProductMajor As String = String.Empty
    Private ProductMinor As String = String.Empty
    Private ProductIcon As String = String.Empty
    ''' <summary>
    ''' Install folder of the current product with a trailing backslash. Master files are read from
    ''' its MASTER, Addins and Templates subfolders.
    ''' </summary>
    Private ProductFiles As String = String.Empty
    ''' <summary>
    ''' One below the major version, for example 7.0 when ProductMajor is 8.0. LoadProductFiles uses
    ''' it to find a previous install's MASTER folder to migrate from.
    ''' </summary>
    Private ProductPriorMajor As String = String.Empty
    Private ProductNumber As Integer = 0
    ''' <summary>
    ''' Full registry paths passed to My.Computer.Registry.GetValue and SetValue. HKEY_CU is the
    ''' user root, HKEY_CU_Prod adds the product name, and HKEY_CU_Path adds the major version;
    ''' AppVersion, zConvert and the master and online path values live under HKEY_CU_Path.
    ''' </summary>
    Private HKEY_CU As String = String.Empty
    Private HKEY_CU_Prod As String = String.Empty
    Private HKEY_CU_Path As String = String.Empty
    Private CommonSubPath As String = String.Empty
    ''' <summary>
    ''' Both come from the product's machine key, and only the value 3 has an effect. LoadBehavior 3
    ''' installs the add-in as it is added, and LoadMasters 3 lets LoadProductFiles copy master
    ''' files.
    ''' </summary>
    Private LoadBehavior As Integer = 0
    Private LoadMasters As Integer = 0
    ''' <summary>
    ''' Holds the AddIn returned by the latest LoadAddins call. With several products installed, it
    ''' refers to the last one registered.
    ''' </summary>
    Private WordAddin As Microsoft.Office.Interop.Word.AddIn
    ''' <summary>
    ''' Same Word object as Application, set at the start of PerformManagerDuties. Every ini read
    ''' and write in this class goes through its System.PrivateProfileString.
    ''' </summary>
    Private wApp As Microsoft.Office.Interop.Word.Application
    Private OfficeVersion As String = String.Empty
    ''' <summary>
    ''' Version number written to the user key as OfficeVersion. It can differ from Word's own
    ''' Version; see the build check in PerformManagerDuties.
    ''' </summary>
    Private ActualVersion As String = String.Empty
    ''' <summary>
    ''' Each folder path below ends in a backslash, so file and folder names can be appended by
    ''' plain concatenation.
    ''' </summary>
    Private UserAppData As String = String.Empty
    Private UserDocuments As String = String.Empty
    Private UserHome As String = String.Empty
    Private UserTemplates As String = String.Empty
    ''' <summary>
    ''' User-side paths of the built-in collections. Each is the master path, then MASTER\, then the
    ''' collection folder name from My.Resources, then a backslash. They are rebuilt only for a
    ''' product whose install has a MASTER folder.
    ''' </summary>
    Private DefaultCollection As String = String.Empty
    Private ElegantCollection As String = String.Empty
    Private ModernCollection As String = String.Empty
    Private NarrowCollection As String = String.Empty
    Private Office365ColorsCollection As String = String.Empty
    Private Office365CyanCollection As String = String.Empty 'Added 12/11/2020
    Private Office365GreyCollection As String = String.Empty '
    Private Office365LtBlueCollection As String = String.Empty '
    Private Office365MonochromeCollection As String = String.Empty '
    Private Office365ReferenceCollection As String = String.Empty 'Added 09/29/2018
    Private IdCollection As String = String.Empty
    Private WritersCollection As String = String.Empty
    ''' <summary>
    ''' Name of the preferences ini inside each collection folder. TransferPriorPreferences copies
    ''' keys from an old copy of this file into a new one.
    ''' </summary>
    Private gPrefFile As String = "zLGPpref.ini"
    ''' <summary>
    ''' MASTER folder of the previous major version, or empty when none was found. It is cleared at
    ''' the start of each LoadProductFiles call, so a prior folder found for one product does not
    ''' carry into the next.
    ''' </summary>
    Private PriorPath As String = String.Empty
    ''' <summary>
    ''' Filled by NewBlocksRoutine with one comma-separated entry per block, and set back to Nothing
    ''' when startup ends.
    ''' </summary>
    Private StyleArray As List(Of String) ' Added variable 3/24/2021

    ''' <summary>
    ''' Both collections are created in InitializeControls, opened and closed around data binding,
    ''' and disposed in OnShutdown.
    ''' </summary>
    Friend WithEvents CustomTaskPanes As Microsoft.Office.Tools.CustomTaskPaneCollection
    Friend WithEvents VstoSmartTags As Microsoft.Office.Tools.SmartTagCollection
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "14.0.0.0")>
    Friend WithEvents Application As Microsoft.Office.Interop.Word.Application


    ''' <summary>
    ''' Raised through OnStartup after Initialize has set Application and Globals.ThisAddIn, so
    ''' PerformManagerDuties can reach Word here. StyleArray is released afterwards because the
    ''' block list is needed only during this setup pass.
    ''' </summary>
    Private Sub ThisAddIn_Startup() Handles Me.Startup
        PerformManagerDuties()
        StyleArray = Nothing
    End Sub

    ''' <summary>
    ''' Walks each product subkey registered on the machine. It derives that product's paths from
    ''' the registry, re-registers its Word add-in from the current install folder and, when the
    ''' install has a MASTER folder, builds the collection paths and calls LoadProductFiles. When
    ''' the machine key is missing, it returns before any user key or folder is created.
    ''' </summary>
    Private Sub PerformManagerDuties()
        ' 20 July 2016: Changed CurrentUser to LocalMachine 
        ' 18 Aug 2016: Changed to reference registry path instead of hard coded reference
        ' 13 May 2021: Added support for Word 2019 (Major 17) 
        '       No other change since 2016 so working from same files
        Dim langID As Integer = Application.LanguageSettings.LanguageID(Microsoft.Office.Core.MsoAppLanguageID.msoLanguageIDUI)
        ' Takes Word's UI language so that My.Resources lookups below, including collection folder
        ' names and message texts, resolve for that culture. It has to be set before the first
        ' resource lookup in this method.
        Dim currentCulture As System.Globalization.CultureInfo = New System.Globalization.CultureInfo(langID)
        System.Threading.Thread.CurrentThread.CurrentUICulture = currentCulture

        ' Check that Add-in is listed in HKEY_LOCAL_MACHINE
        Dim regKey As Microsoft.Win32.RegistryKey = My.Computer.Registry.LocalMachine.OpenSubKey(PubRegHive & "\Add-in Manager Word")
        ' Without the machine-wide product list there is nothing to set up for this user.
        If regKey Is Nothing Then
            Exit Sub ' No Add-in information found. Exit 
        End If

        wApp = Globals.ThisAddIn.Application
        OfficeVersion = wApp.Version
        ' Word's Build has four dot-separated parts, so index 2 is the build number tested below.
        Dim VersionArray = Split(wApp.Build, ".") ' Arg 2 is major, minor, build, revision
        ActualVersion = wApp.Version
        ' ActualVersion stays 16.0 only when Version is 16.0 and the build part is below 10827.
        ' For example, build 16.0.10730.x stays 16.0, build 16.0.14326.x becomes 17.0, and any
        ' Version other than 16.0 also becomes 17.0. Because And does not short-circuit, index 2
        ' is read in every case.
        If Not (ActualVersion = "16.0" And VersionArray(2) < 10827) Then '16.0 is version number for 16,17,18 and 19. 
            ActualVersion = "17.0"
        End If
        HKEY_CU = "HKEY_CURRENT_USER\" & PubRegHive
        ' SetValue creates the user key if it does not exist yet.
        My.Computer.Registry.SetValue(HKEY_CU, "OfficeVersion", ActualVersion)

        UserAppData = String.Concat(System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData), "\")
        UserHome = String.Concat(System.Environment.GetFolderPath(System.Environment.SpecialFolder.UserProfile), "\")

        ' Makes sure the per-user key exists. The handle is closed at once because all later
        ' access goes through the full HKEY_CU path strings.
        Dim UserKey As Microsoft.Win32.RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey(PubRegHive)
        If UserKey Is Nothing Then
            UserKey = My.Computer.Registry.CurrentUser.CreateSubKey(PubRegHive)
        End If
        UserKey.Close()

        ' Per-user folder under roaming AppData. The default master path of each product points
        ' inside it.
        If Directory.Exists(String.Concat(UserAppData, Publisher)) = False Then
            Directory.CreateDirectory(String.Concat(UserAppData, Publisher))
        End If

        ' Writes a default documents folder, the profile's Documents folder, only when zPath is
        ' missing or empty. A value the user or another tool has stored is left alone.
        If String.IsNullOrEmpty(CStr(My.Computer.Registry.GetValue(HKEY_CU, "zPath", vbNullString))) Then
            UserDocuments = String.Concat(System.Environment.GetFolderPath(System.Environment.SpecialFolder.UserProfile), "\Documents\")
            If Not String.IsNullOrEmpty(UserDocuments) Then
                My.Computer.Registry.SetValue(HKEY_CU, "zPath", UserDocuments)
            End If
        End If
        ' Read back from the registry so that a stored zPath wins over the default. The trailing
        ' backslash is added because later code appends folder names straight onto it.
        UserDocuments = CStr(My.Computer.Registry.GetValue(HKEY_CU, "zPath", vbNullString))
        If Not UserDocuments.EndsWith("\") Then
            UserDocuments = UserDocuments & "\"
        End If

        ' Seeds zUserTemplates from Word's user templates option. If Word returns nothing, it
        ' falls back to Microsoft\Templates under roaming AppData, and as with zPath an existing
        ' value is kept.
        If String.IsNullOrEmpty(CStr(My.Computer.Registry.GetValue(HKEY_CU, "zUserTemplates", vbNullString))) Then
            UserTemplates = wApp.Options.DefaultFilePath(Microsoft.Office.Interop.Word.WdDefaultFilePath.wdUserTemplatesPath)
            If String.IsNullOrEmpty(UserTemplates) Then
                UserTemplates = UserAppData & "Microsoft\Templates\"
            End If
            My.Computer.Registry.SetValue(HKEY_CU, "zUserTemplates", UserTemplates)
        End If
        ' Re-read and normalised to a trailing backslash, the same way as UserDocuments.
        UserTemplates = CStr(My.Computer.Registry.GetValue(HKEY_CU, "zUserTemplates", vbNullString))
        If Not UserTemplates.EndsWith("\") Then
            UserTemplates = UserTemplates & "\"
        End If


        ' Get names of any and all LDT Add-in products listed in the registry
        Dim myProducts As String() = regKey.GetSubKeyNames()
        ' One pass per product subkey under the Add-in Manager key. Each pass overwrites the
        ' shared product fields before calling the helpers that read them.
        For ndx As Integer = 0 To myProducts.Count - 1
            ' Loop thru however many products are registered on this computer for this hive
            If Not String.IsNullOrEmpty(myProducts(ndx)) Then
                ProductName = myProducts(ndx)
                ' The product key is closed as soon as its values are read. A missing value comes
                ' back as Nothing and converts to 0 or Nothing below.
                Using ProductKey As Microsoft.Win32.RegistryKey = regKey.OpenSubKey(ProductName)
                    ' For Major Version 8 this gives ProductMajor 8.0 and ProductPriorMajor 7.0. A
                    ' missing value gives 0, so the paths would use 0.0 and -1.0.
                    ProductNumber = CType(ProductKey.GetValue("Major Version"), Integer)
                    ProductMajor = String.Concat(ProductNumber.ToString, ".0")
                    ' Kept as text because it is compared as text with the AppVersion value to
                    ' decide whether collection refreshes run.
                    ProductMinor = CType(ProductKey.GetValue("Minor Version"), String)
                    ProductPriorMajor = String.Concat(CType(ProductNumber - 1, String), ".0")
                    ProductAddin = CStr(ProductKey.GetValue("ProductAddin"))
                    LoadBehavior = CType(ProductKey.GetValue("LoadBehavior"), Integer)
                    LoadMasters = CType(ProductKey.GetValue("ProductMasters"), Integer)
                    ProductIcon = CType(ProductKey.GetValue("ProductIcon"), String)
                End Using

                ' Example: with product P and major 8.0, HKEY_CU_Path is
                ' HKEY_CURRENT_USER\Software\<publisher>\P\8.0.
                HKEY_CU_Prod = String.Concat(HKEY_CU, "\", ProductName)
                HKEY_CU_Path = String.Concat(HKEY_CU_Prod, "\", ProductMajor)

                ' Shared tail of the install path, for example \<publisher>\P\8.0\, so
                ' ProductFiles ends in a backslash.
                CommonSubPath = String.Concat("\", Publisher, "\", ProductName, "\", ProductMajor, "\")
                ' On 64-bit Windows the install is looked up under the 32-bit Program Files
                ' folder.
                If System.Environment.Is64BitOperatingSystem Then
                    ProductFiles = String.Concat(System.Environment.GetFolderPath(System.Environment.SpecialFolder.ProgramFilesX86), CommonSubPath)
                Else
                    ProductFiles = String.Concat(System.Environment.GetFolderPath(System.Environment.SpecialFolder.ProgramFiles), CommonSubPath)
                End If

                'Prep to load addin and insure its path is valid.  I_E_: use currently correct file path if master
                'products files are moved or the disk letter is changed
                If (File.Exists(String.Concat(ProductFiles, "Addins\", ProductAddin)) Or File.Exists(String.Concat(ProductFiles, "Templates\", ProductAddin))) Then
                    ' LoadAddins removes any existing entry by this name before adding, so the
                    ' registration follows the file's current location.
                    LoadAddins()
                Else
                    ' With no add-in file in either folder, any Word entry left under this name is
                    ' deleted.
                    RemoveAddins()
                End If

                ' Sets the default master path for this major version,
                ' AppData\<publisher>\<product>\<major>\, only when none is stored. A user-chosen
                ' location is kept, and all collection paths below start from this value.
                If String.IsNullOrEmpty(CStr(My.Computer.Registry.GetValue(HKEY_CU_Path, "DORLETOR_MasterPath", vbNullString))) Then
                    My.Computer.Registry.SetValue(HKEY_CU_Path, "DORLETOR_MasterPath",
                        String.Concat(UserAppData, Publisher, "\", ProductName, "\", ProductMajor, "\"))
                End If

                ' Online path defaults to QLM\Release\ under the install folder and is likewise
                ' written only when empty.
                If String.IsNullOrEmpty(CStr(My.Computer.Registry.GetValue(HKEY_CU_Path, "DORLETOR_OnlinePath", vbNullString))) Then
                    My.Computer.Registry.SetValue(HKEY_CU_Path, "DORLETOR_OnlinePath", String.Concat(ProductFiles, "QLM\Release\"))
                End If

                ' Collection paths are built only when the install ships a MASTER folder. When it
                ' does not, the fields keep whatever they held for the previous product and
                ' RemoveProductFiles runs instead.
                If Directory.Exists(String.Concat(ProductFiles, "MASTER")) Then
                    ' The registry value is an Object, and & joins it as text, so a master path of
                    ' C:\U\P\8.0\ gives C:\U\P\8.0\MASTER\<Default name>\.
                    DefaultCollection = My.Computer.Registry.GetValue(HKEY_CU_Path, "DORLETOR_MasterPath", vbNullString) & "MASTER\" & My.Resources.Collection_Default & "\"
                    ElegantCollection = My.Computer.Registry.GetValue(HKEY_CU_Path, "DORLETOR_MasterPath", vbNullString) & "MASTER\" & My.Resources.Collection_Elegant & "\"
                    ModernCollection = My.Computer.Registry.GetValue(HKEY_CU_Path, "DORLETOR_MasterPath", vbNullString) & "MASTER\" & My.Resources.Collection_Modern & "\"
                    NarrowCollection = My.Computer.Registry.GetValue(HKEY_CU_Path, "DORLETOR_MasterPath", vbNullString) & "MASTER\" & My.Resources.Collection_Narrow & "\"
                    Office365ColorsCollection = My.Computer.Registry.GetValue(HKEY_CU_Path, "DORLETOR_MasterPath", vbNullString) & "MASTER\" & My.Resources.Collection_Office365Colors & "\"
                    Office365CyanCollection = My.Computer.Registry.GetValue(HKEY_CU_Path, "DORLETOR_MasterPath", vbNullString) & "MASTER\" & My.Resources.Collection_Office365Cyan & "\"
                    Office365GreyCollection = My.Computer.Registry.GetValue(HKEY_CU_Path, "DORLETOR_MasterPath", vbNullString) & "MASTER\" & My.Resources.Collection_Office365Grey & "\"
                    Office365LtBlueCollection = My.Computer.Registry.GetValue(HKEY_CU_Path, "DORLETOR_MasterPath", vbNullString) & "MASTER\" & My.Resources.Collection_Office365LtBlue & "\"
                    Office365MonochromeCollection = My.Computer.Registry.GetValue(HKEY_CU_Path, "DORLETOR_MasterPath", vbNullString) & "MASTER\" & My.Resources.Collection_Office365Mono & "\"
                    Office365ReferenceCollection = My.Computer.Registry.GetValue(HKEY_CU_Path, "DORLETOR_MasterPath", vbNullString) & "MASTER\" & My.Resources.Collection_Office365Refer & "\" '06-17-2021
                    IdCollection = My.Computer.Registry.GetValue(HKEY_CU_Path, "DORLETOR_MasterPath", vbNullString) & "MASTER\" & My.Resources.Collection_ID & "\"
                    WritersCollection = My.Computer.Registry.GetValue(HKEY_CU_Path, "DORLETOR_MasterPath", vbNullString) & "MASTER\" & My.Resources.Collection_Writers & "\"
                    LoadProductFiles()
                Else
                    RemoveProductFiles()
                End If
            End If
        Next
        ' Closed only after the loop, because every pass opens product subkeys through it.
        regKey.Close()

    End Sub

    ''' <summary>
    ''' Lists the product's add-in with Word from where it is installed now, from Addins\ or else
    ''' Templates\, in place of any entry of the same name left from an older folder or drive
    ''' letter. It is installed (loaded) only when the product's LoadBehavior is 3.
    ''' </summary>
    Private Sub LoadAddins()
        Dim AddinFile As String = String.Concat(ProductFiles, "Addins\", ProductAddin)
        If Not File.Exists(AddinFile) Then AddinFile = String.Concat(ProductFiles, "Templates\", ProductAddin)
        ' Clears same-named entries first so the entry added next is the only one and points at
        ' the current folder.
        RemoveAddins()
        WordAddin = wApp.AddIns.Add(AddinFile, LoadBehavior = 3)
    End Sub

    ''' <summary>
    ''' Deletes every entry named ProductAddin from Word's add-in list.
    ''' </summary>
    Private Sub RemoveAddins()
        ' Word's AddIns collection is 1-based and shrinks on Delete, so it is walked from the end;
        ' counting upward would skip the entry that slides into a deleted slot.
        For ndx As Integer = wApp.AddIns.Count To 1 Step -1
            If wApp.AddIns(ndx).Name = ProductAddin Then wApp.AddIns(ndx).Delete()
        Next
    End Sub

    ''' <summary>
    ''' Copies the product's MASTER content into the user's master path and, once per minor version,
    ''' refreshes collections flagged in the product's update ini. It returns False only when
    ''' LoadMasters is not 3 or no master path is stored, and True otherwise even if individual
    ''' copies failed. Which folders it handles depends on the product name: the first Select case
    ''' handles the full set of themed collections, preference migration and custom collection
    ''' updates.
    ''' </summary>
    Private Function LoadProductFiles() As Boolean
        Dim NewPrefFilePath As String
        Dim CheckVersion As String
        Dim bCreated As Boolean
        Dim FolderName As String
        Dim Slash As Integer
        Dim OldFileName As String = String.Empty
        Dim FullPath As String = String.Empty
        Dim NewPrefFile As String = String.Empty
        Dim OldPrefFile As String = String.Empty
        Dim DefaultFiles As String() = Nothing
        ' From here on, a failing copy, rename, delete or conversion is skipped and the next
        ' statement runs, so one bad folder does not stop the rest. This stays in force until the
        ' On Error GoTo 0 inside the Support update.
        On Error Resume Next
        PriorPath = String.Empty

        ' Master files are managed only for products whose ProductMasters value is 3.
        If LoadMasters <> 3 Then Return False
        If String.IsNullOrEmpty(CStr(My.Computer.Registry.GetValue(HKEY_CU_Path, "DORLETOR_MasterPath", vbNullString))) Then Return False

        'Ensure the MASTER files are where they should be
        NewPrefFilePath = My.Computer.Registry.GetValue(HKEY_CU_Path, "DORLETOR_MasterPath", vbNullString) & "MASTER\"
        ' A MASTER folder that did not exist yet means this major version is being set up for the
        ' first time for this user. bCreated then drives the migration from the prior major
        ' version further down.
        If Directory.Exists(NewPrefFilePath) = False Then
            Directory.CreateDirectory(NewPrefFilePath)
            bCreated = True
        Else
            bCreated = False
        End If

        ' Every product gets the Default collection. CopyDirectory without overwrite raises on
        ' existing files, so each copy is guarded by an existence test on the target.
        If Directory.Exists(DefaultCollection) = False Then
            FileIO.FileSystem.CopyDirectory(String.Concat(ProductFiles, "MASTER\", My.Resources.Collection_Default), DefaultCollection)
        End If
        ' Each case copies only the collections that product uses. Case Else covers any product
        ' not named here.
        Select Case ProductName
            Case "LeaderGuide Pro"
                ' Each themed collection is copied from the install only when missing, so user
                ' edits in an existing collection survive a restart.
                If Directory.Exists(NarrowCollection) = False Then
                    FileIO.FileSystem.CopyDirectory(String.Concat(ProductFiles, "MASTER\", My.Resources.Collection_Narrow), NarrowCollection)
                End If

                If Directory.Exists(Office365ReferenceCollection) = False Then
                    FileIO.FileSystem.CopyDirectory(String.Concat(ProductFiles, "MASTER\", My.Resources.Collection_Office365Refer), Office365ReferenceCollection)
                End If

                If Directory.Exists(Office365MonochromeCollection) = False Then
                    FileIO.FileSystem.CopyDirectory(String.Concat(ProductFiles, "MASTER\", My.Resources.Collection_Office365Mono), Office365MonochromeCollection)
                End If

                If Directory.Exists(Office365LtBlueCollection) = False Then
                    FileIO.FileSystem.CopyDirectory(String.Concat(ProductFiles, "MASTER\", My.Resources.Collection_Office365LtBlue), Office365LtBlueCollection)
                End If

                If Directory.Exists(ElegantCollection) = False Then
                    FileIO.FileSystem.CopyDirectory(String.Concat(ProductFiles, "MASTER\", My.Resources.Collection_Elegant), ElegantCollection)
                End If

                If Directory.Exists(ModernCollection) = False Then
                    FileIO.FileSystem.CopyDirectory(String.Concat(ProductFiles, "MASTER\", My.Resources.Collection_Modern), ModernCollection)
                End If

                If Directory.Exists(Office365ColorsCollection) = False Then
                    FileIO.FileSystem.CopyDirectory(String.Concat(ProductFiles, "MASTER\", My.Resources.Collection_Office365Colors), Office365ColorsCollection)
                End If

                'Added 12/11/2020
                If Directory.Exists(Office365CyanCollection) = False Then
                    FileIO.FileSystem.CopyDirectory(String.Concat(ProductFiles, "MASTER\", My.Resources.Collection_Office365Cyan), Office365CyanCollection)
                End If

                If Directory.Exists(Office365GreyCollection) = False Then
                    FileIO.FileSystem.CopyDirectory(String.Concat(ProductFiles, "MASTER\", My.Resources.Collection_Office365Grey), Office365GreyCollection)
                End If

                ' The master path already ends in a backslash, so the support folder is
                ' <master>Support with no separator added.
                If Directory.Exists(My.Computer.Registry.GetValue(HKEY_CU_Path, "DORLETOR_MasterPath", vbNullString) & "Support") = False Then
                    FileIO.FileSystem.CopyDirectory(String.Concat(ProductFiles, "MASTER\Support\"),
                        CStr(My.Computer.Registry.GetValue(HKEY_CU_Path, "DORLETOR_MasterPath", vbNullString) & "Support"))
                End If

                ' First run for this major version. zConvert is set to 1 for other code to act on,
                ' and preferences and custom collections are pulled from the prior major version
                ' when one is found.
                If bCreated Then
                    My.Computer.Registry.SetValue(HKEY_CU_Path, "zConvert", 1)
                    'To transfer User Preferences from latest major version of addin
                    If (Directory.Exists(UserAppData & Publisher & "\" & ProductName & "\" & ProductPriorMajor & "\" & "MASTER" & "\" & My.Resources.Collection_Default)) Then
                        PriorPath = UserAppData & Publisher & "\" & ProductName & "\" & ProductPriorMajor & "\MASTER\"
                    ElseIf (Directory.Exists(UserDocuments & Publisher & "\" & ProductName & "\" & ProductPriorMajor & "\" & "MASTER" & "\" & My.Resources.Collection_Default)) Then
                        PriorPath = UserDocuments & Publisher & "\" & ProductName & "\" & ProductPriorMajor & "\MASTER\"
                    End If
                    If Not String.IsNullOrEmpty(PriorPath) Then
                        ' Only the top-level collection folders of the prior MASTER are examined.
                        For Each SubDirectory As String In My.Computer.FileSystem.GetDirectories(PriorPath,
                                Microsoft.VisualBasic.FileIO.SearchOption.SearchTopLevelOnly)
                            ' Takes the text after the last backslash, for example ...\MASTER\My
                            ' Set gives My Set.
                            Slash = InStrRev(SubDirectory, "\")
                            FolderName = Mid(SubDirectory, Slash + 1)
                            If FolderName <> "" Then
                                Select Case FolderName
                                    Case My.Resources.Collection_Default
                                        ' The Default collection is not copied over; only its
                                        ' preference keys are moved into the freshly copied
                                        ' Default ini, so new master content is kept.
                                        NewPrefFile = DefaultCollection & gPrefFile
                                        OldPrefFile = PriorPath & My.Resources.Collection_Default & "\" & gPrefFile
                                        TransferPriorPreferences(OldPrefFile, NewPrefFile)

                                    ' These three built-in collections were copied fresh from the
                                    ' install above and are not migrated.
                                    Case My.Resources.Collection_Elegant,
                                         My.Resources.Collection_Modern,
                                         My.Resources.Collection_Narrow
                                        'do nothing
                                    Case Else
                                        If FolderName.StartsWith("Old") Then
                                            'Do Nothing it's probably Old Synonym of Default or some other
                                            'original perhaps dated. Exclude those from transfer becuse they might be setups
                                            'which should no longer exist due to changes in layout made in new version of file
                                        Else
                                            ' Built-in Office365 collections also reach this
                                            ' branch, but they were just copied from the install,
                                            ' so this existence test skips them. A prior folder
                                            ' counts as a custom collection only when it has a UI
                                            ' subfolder.
                                            If Not Directory.Exists(NewPrefFilePath & FolderName) Then
                                                If (Directory.Exists(PriorPath & FolderName & "\" & "UI")) Then

                                                    FileIO.FileSystem.CopyDirectory(PriorPath & FolderName, NewPrefFilePath & FolderName)
                                                    ' Runs over all custom collections in the new MASTER
                                                    ' each time one is copied. Repeat passes leave the
                                                    ' same results, because UpdateINI writes fixed
                                                    ' values or values copied within the same
                                                    ' collection.
                                                    UpdateCustomCollections(True, NewPrefFilePath)

                                                End If

                                            End If

                                        End If
                                End Select

                            End If
                        Next
                    End If
                End If
                'To ensure that all personally added elements get added to collections, users have asked support personel
                'to stop performing checkup then placing collections in Temp directory for user review and re-update after
                'all elements have been manually added.  Attempted to deal with this following function call and blocks update
                'until version change is introduced.
                If ProductMinor <> My.Computer.Registry.GetValue(HKEY_CU_Path, "AppVersion", Nothing) Then
                    ' The update ini uses ProductMinor as the section and the collection name as
                    ' the key, e.g. section [7.1] with Default=True. Each key decides whether that
                    ' collection is replaced by its master copy; a missing key reads as "" and
                    ' replaces nothing.
                    CheckVersion = wApp.System.PrivateProfileString(String.Concat(ProductFiles, "MASTER\ApplicationUpdate.ini"), ProductMinor, "Default")
                    ' Each refresh follows the same order: delete any earlier backup, rename the
                    ' live folder to the backup name, then copy the master in. The old backup must
                    ' go first because a rename onto an existing name fails.
                    If CheckVersion <> "" AndAlso CBool(CheckVersion) Then
                        If Directory.Exists(NewPrefFilePath & My.Resources.cMsg_Old & My.Resources.Collection_Default & " " & My.Resources.cMsg_Copy) Then _
                            FileIO.FileSystem.DeleteDirectory(NewPrefFilePath & My.Resources.cMsg_Old & My.Resources.Collection_Default & " " & My.Resources.cMsg_Copy, FileIO.DeleteDirectoryOption.DeleteAllContents)
                        ' RenameDirectory takes only the new leaf name, so the backup sits beside
                        ' the collection as <cMsg_Old><collection> <cMsg_Copy>, the same name the
                        ' delete above tests for.
                        My.Computer.FileSystem.RenameDirectory(NewPrefFilePath & My.Resources.Collection_Default, My.Resources.cMsg_Old & My.Resources.Collection_Default & " " & My.Resources.cMsg_Copy)
                        FileIO.FileSystem.CopyDirectory(String.Concat(ProductFiles, "MASTER\", My.Resources.Collection_Default), DefaultCollection)
                        NewPrefFile = DefaultCollection & gPrefFile
                        ' Only Default carries preferences forward, reading them from the backup
                        ' that was just renamed. The other refreshed collections start from master
                        ' settings.
                        OldPrefFile = NewPrefFilePath & My.Resources.cMsg_Old & My.Resources.Collection_Default & " " & My.Resources.cMsg_Copy & "\" & gPrefFile
                        TransferPriorPreferences(OldPrefFile, NewPrefFile)
                    End If
                    CheckVersion = wApp.System.PrivateProfileString(String.Concat(ProductFiles, "MASTER\ApplicationUpdate.ini"), ProductMinor, "Elegant")
                    If CheckVersion <> "" AndAlso CBool(CheckVersion) Then
                        If Directory.Exists(NewPrefFilePath & My.Resources.cMsg_Old & My.Resources.Collection_Elegant & " " & My.Resources.cMsg_Copy) Then _
                            FileIO.FileSystem.DeleteDirectory(NewPrefFilePath & My.Resources.cMsg_Old & My.Resources.Collection_Elegant & " " & My.Resources.cMsg_Copy, FileIO.DeleteDirectoryOption.DeleteAllContents)
                        My.Computer.FileSystem.RenameDirectory(NewPrefFilePath & My.Resources.Collection_Elegant, My.Resources.cMsg_Old & My.Resources.Collection_Elegant & " " & My.Resources.cMsg_Copy)
                        FileIO.FileSystem.CopyDirectory(String.Concat(ProductFiles, "MASTER\", My.Resources.Collection_Elegant), ElegantCollection)
                    End If
                    CheckVersion = wApp.System.PrivateProfileString(String.Concat(ProductFiles, "MASTER\ApplicationUpdate.ini"), ProductMinor, "Modern")
                    If CheckVersion <> "" AndAlso CBool(CheckVersion) Then
                        If Directory.Exists(NewPrefFilePath & My.Resources.cMsg_Old & My.Resources.Collection_Modern & " " & My.Resources.cMsg_Copy) Then _
                            FileIO.FileSystem.DeleteDirectory(NewPrefFilePath & My.Resources.cMsg_Old & My.Resources.Collection_Modern & " " & My.Resources.cMsg_Copy, FileIO.DeleteDirectoryOption.DeleteAllContents)
                        My.Computer.FileSystem.RenameDirectory(NewPrefFilePath & My.Resources.Collection_Modern, My.Resources.cMsg_Old & My.Resources.Collection_Modern & " " & My.Resources.cMsg_Copy)
                        FileIO.FileSystem.CopyDirectory(String.Concat(ProductFiles, "MASTER\", My.Resources.Collection_Modern), ModernCollection)
                    End If
                    CheckVersion = wApp.System.PrivateProfileString(String.Concat(ProductFiles, "MASTER\ApplicationUpdate.ini"), ProductMinor, "Narrow")
                    If CheckVersion <> "" AndAlso CBool(CheckVersion) Then
                        If Directory.Exists(NewPrefFilePath & My.Resources.cMsg_Old & My.Resources.Collection_Narrow & " " & My.Resources.cMsg_Copy) Then _
                            FileIO.FileSystem.DeleteDirectory(NewPrefFilePath & My.Resources.cMsg_Old & My.Resources.Collection_Narrow & " " & My.Resources.cMsg_Copy, FileIO.DeleteDirectoryOption.DeleteAllContents)
                        My.Computer.FileSystem.RenameDirectory(NewPrefFilePath & My.Resources.Collection_Narrow, My.Resources.cMsg_Old & My.Resources.Collection_Narrow & " " & My.Resources.cMsg_Copy)
                        FileIO.FileSystem.CopyDirectory(String.Concat(ProductFiles, "MASTER\", My.Resources.Collection_Narrow), NarrowCollection)
                    End If
                    CheckVersion = wApp.System.PrivateProfileString(String.Concat(ProductFiles, "MASTER\ApplicationUpdate.ini"), ProductMinor, "Office365Colors")
                    If CheckVersion <> "" AndAlso CBool(CheckVersion) Then
                        If Directory.Exists(NewPrefFilePath & My.Resources.cMsg_Old & My.Resources.Collection_Office365Colors & " " & My.Resources.cMsg_Copy) Then _
                            FileIO.FileSystem.DeleteDirectory(NewPrefFilePath & My.Resources.cMsg_Old & My.Resources.Collection_Office365Colors & " " & My.Resources.cMsg_Copy, FileIO.DeleteDirectoryOption.DeleteAllContents)
                        My.Computer.FileSystem.RenameDirectory(NewPrefFilePath & My.Resources.Collection_Office365Colors, My.Resources.cMsg_Old & My.Resources.Collection_Office365Colors & " " & My.Resources.cMsg_Copy)
                        FileIO.FileSystem.CopyDirectory(String.Concat(ProductFiles, "MASTER\", My.Resources.Collection_Office365Colors), Office365ColorsCollection)
                    End If

                    'Added 12/11/2020
                    CheckVersion = wApp.System.PrivateProfileString(String.Concat(ProductFiles, "MASTER\ApplicationUpdate.ini"), ProductMinor, "Office365Cyan")
                    If CheckVersion <> "" AndAlso CBool(CheckVersion) Then
                        If Directory.Exists(NewPrefFilePath & My.Resources.cMsg_Old & My.Resources.Collection_Office365Cyan & " " & My.Resources.cMsg_Copy) Then _
                            FileIO.FileSystem.DeleteDirectory(NewPrefFilePath & My.Resources.cMsg_Old & My.Resources.Collection_Office365Cyan & " " & My.Resources.cMsg_Copy, FileIO.DeleteDirectoryOption.DeleteAllContents)
                        My.Computer.FileSystem.RenameDirectory(NewPrefFilePath & My.Resources.Collection_Office365Cyan, My.Resources.cMsg_Old & My.Resources.Collection_Office365Cyan & " " & My.Resources.cMsg_Copy)
                        FileIO.FileSystem.CopyDirectory(String.Concat(ProductFiles, "MASTER\", My.Resources.Collection_Office365Cyan), Office365CyanCollection)
                    End If

                    CheckVersion = wApp.System.PrivateProfileString(String.Concat(ProductFiles, "MASTER\ApplicationUpdate.ini"), ProductMinor, "Office365Grey")
                    If CheckVersion <> "" AndAlso CBool(CheckVersion) Then
                        If Directory.Exists(NewPrefFilePath & My.Resources.cMsg_Old & My.Resources.Collection_Office365Grey & " " & My.Resources.cMsg_Copy) Then _
                            FileIO.FileSystem.DeleteDirectory(NewPrefFilePath & My.Resources.cMsg_Old & My.Resources.Collection_Office365Grey & " " & My.Resources.cMsg_Copy, FileIO.DeleteDirectoryOption.DeleteAllContents)
                        My.Computer.FileSystem.RenameDirectory(NewPrefFilePath & My.Resources.Collection_Office365Grey, My.Resources.cMsg_Old & My.Resources.Collection_Office365Grey & " " & My.Resources.cMsg_Copy)
                        FileIO.FileSystem.CopyDirectory(String.Concat(ProductFiles, "MASTER\", My.Resources.Collection_Office365Grey), Office365GreyCollection)
                    End If

                    CheckVersion = wApp.System.PrivateProfileString(String.Concat(ProductFiles, "MASTER\ApplicationUpdate.ini"), ProductMinor, "Office365LtBlue")
                    If CheckVersion <> "" AndAlso CBool(CheckVersion) Then
                        If Directory.Exists(NewPrefFilePath & My.Resources.cMsg_Old & My.Resources.Collection_Office365LtBlue & " " & My.Resources.cMsg_Copy) Then _
                            FileIO.FileSystem.DeleteDirectory(NewPrefFilePath & My.Resources.cMsg_Old & My.Resources.Collection_Office365LtBlue & " " & My.Resources.cMsg_Copy, FileIO.DeleteDirectoryOption.DeleteAllContents)
                        My.Computer.FileSystem.RenameDirectory(NewPrefFilePath & My.Resources.Collection_Office365LtBlue, My.Resources.cMsg_Old & My.Resources.Collection_Office365LtBlue & " " & My.Resources.cMsg_Copy)
                        FileIO.FileSystem.CopyDirectory(String.Concat(ProductFiles, "MASTER\", My.Resources.Collection_Office365LtBlue), Office365LtBlueCollection)
                    End If

                    CheckVersion = wApp.System.PrivateProfileString(String.Concat(ProductFiles, "MASTER\ApplicationUpdate.ini"), ProductMinor, "Office365Mono")
                    If CheckVersion <> "" AndAlso CBool(CheckVersion) Then
                        If Directory.Exists(NewPrefFilePath & My.Resources.cMsg_Old & My.Resources.Collection_Office365Mono & " " & My.Resources.cMsg_Copy) Then _
                            FileIO.FileSystem.DeleteDirectory(NewPrefFilePath & My.Resources.cMsg_Old & My.Resources.Collection_Office365Mono & " " & My.Resources.cMsg_Copy, FileIO.DeleteDirectoryOption.DeleteAllContents)
                        My.Computer.FileSystem.RenameDirectory(NewPrefFilePath & My.Resources.Collection_Office365Mono, My.Resources.cMsg_Old & My.Resources.Collection_Office365Mono & " " & My.Resources.cMsg_Copy)
                        FileIO.FileSystem.CopyDirectory(String.Concat(ProductFiles, "MASTER\", My.Resources.Collection_Office365Mono), Office365MonochromeCollection)
                    End If

                    CheckVersion = wApp.System.PrivateProfileString(String.Concat(ProductFiles, "MASTER\ApplicationUpdate.ini"), ProductMinor, "Office365Refer")
                    If CheckVersion <> "" AndAlso CBool(CheckVersion) Then
                        If Directory.Exists(NewPrefFilePath & My.Resources.cMsg_Old & My.Resources.Collection_Office365Refer & " " & My.Resources.cMsg_Copy) Then _
                            FileIO.FileSystem.DeleteDirectory(NewPrefFilePath & My.Resources.cMsg_Old & My.Resources.Collection_Office365Refer & " " & My.Resources.cMsg_Copy, FileIO.DeleteDirectoryOption.DeleteAllContents)
                        My.Computer.FileSystem.RenameDirectory(NewPrefFilePath & My.Resources.Collection_Office365Refer, My.Resources.cMsg_Old & My.Resources.Collection_Office365Refer & " " & My.Resources.cMsg_Copy)
                        FileIO.FileSystem.CopyDirectory(String.Concat(ProductFiles, "MASTER\", My.Resources.Collection_Office365Refer), Office365ReferenceCollection)
                    End If

                    'Update Support file if icons more current than those currently stored
                    CheckVersion = wApp.System.PrivateProfileString(String.Concat(ProductFiles, "MASTER\ApplicationUpdate.ini"), ProductMinor, "Support")
                    If CheckVersion <> "" AndAlso CBool(CheckVersion) Then
                        ' The spreadsheet is replaced only when the update ini flags Support for
                        ' this minor version.
                        Dim IconPath As String = CStr(My.Computer.Registry.GetValue(HKEY_CU_Path, "DORLETOR_MasterPath", vbNullString) & "Support")
                        Dim NewName As String = "LGPro Icons"
                        ' Taken before AppVersion is overwritten at the end of this block, so it
                        ' still names the version being replaced.
                        Dim OldVers As String = CStr(My.Computer.Registry.GetValue(HKEY_CU_Path, "AppVersion", vbNullString))
                        ' Error skipping is switched off for the rest of the function whenever
                        ' this branch runs. A failure in the icon rename or copy, or in the
                        ' AppVersion write, then reaches PerformManagerDuties, which has no
                        ' handler.
                        On Error GoTo 0
                        If OldVers = ProductMinor Then GoTo SupportUpdated 'Do not expect to see, but possible
                        ' With no AppVersion yet there is no version to name a backup by, so none
                        ' is made and the copy below overwrites the file.
                        If OldVers <> "" AndAlso FileIO.FileSystem.FileExists(String.Concat(IconPath, "\LGPro Icons.xlsx")) Then
                            'insure new name for old file no prior old file of same name
                            NewName &= Replace(OldVers, ".", "_") & ".xlsx"
                            If FileIO.FileSystem.FileExists(String.Concat(IconPath, "\", NewName)) Then FileIO.FileSystem.DeleteFile(String.Concat(IconPath, "\", NewName))
                            ' Example: with OldVers 7.1 the existing file is renamed to LGPro
                            ' Icons7_1.xlsx. Any earlier file of that name is deleted first, since
                            ' RenameFile will not replace it.
                            FileIO.FileSystem.RenameFile(String.Concat(IconPath, "\LGPro Icons.xlsx"), NewName)
                        End If
                        'Copy from Master to User Store
                        FileIO.FileSystem.CopyFile(String.Concat(ProductFiles, "MASTER\Support\LGPro Icons.xlsx"), String.Concat(IconPath, "\LGPro Icons.xlsx"), True)
                    End If
' The GoTo above lands here, skipping only the icon copy. The Custom refresh and the AppVersion
' write still run.
SupportUpdated:
                    'Update all custom collections to have the most current UI files
                    CheckVersion = wApp.System.PrivateProfileString(String.Concat(ProductFiles, "MASTER\ApplicationUpdate.ini"), ProductMinor, "Custom")
                    ' Unlike the other update keys, this one is compared as text without CBool.
                    ' Only the exact string True triggers the refresh.
                    If CheckVersion = "True" Then
                        ' Brings every user-made collection in the master path up to the current
                        ' UI files through UpdateINI.
                        UpdateCustomCollections(True, NewPrefFilePath)
                    End If

                    ' Recording the minor version stops this refresh block from running again
                    ' until the installed minor version changes.
                    My.Computer.Registry.SetValue(HKEY_CU_Path, "AppVersion", ProductMinor)
                End If

            ' The second product case copies a Templates folder and a documentation file instead
            ' of collections, and reads its own ScripterUpdate.ini rather than
            ' ApplicationUpdate.ini.
            Case "Scripter"
                If Directory.Exists(String.Concat(NewPrefFilePath, "Templates")) = False Then
                    FileIO.FileSystem.CopyDirectory(String.Concat(ProductFiles, "MASTER\Templates"),
                         String.Concat(NewPrefFilePath, "Templates"))
                    ' zConvert marks the first copy of the templates, the same flag the first
                    ' product case sets when its MASTER folder is new.
                    My.Computer.Registry.SetValue(HKEY_CU_Path, "zConvert", 1)
                End If
                ' File.Copy without overwrite; the existence test keeps a user's edited copy of
                ' the document.
                If File.Exists(String.Concat(NewPrefFilePath, "Scripter Documentation.docx")) = False Then
                    File.Copy(String.Concat(ProductFiles, "MASTER\Scripter Documentation.docx"),
                         String.Concat(NewPrefFilePath, "Scripter Documentation.docx"))
                End If

                ' Working folder in the user's documents path; CreateDirectory is skipped when it
                ' already exists.
                If Directory.Exists(String.Concat(UserDocuments, "DORLETOR Scripter\")) = False Then
                    Directory.CreateDirectory(String.Concat(UserDocuments, "DORLETOR Scripter\"))
                End If

                If Not ProductMinor = My.Computer.Registry.GetValue(HKEY_CU_Path, "AppVersion", vbNullString) Then
                    ' Only Default can be refreshed for this product, with the same delete, rename
                    ' and copy order as above and no preference transfer.
                    CheckVersion = wApp.System.PrivateProfileString(String.Concat(ProductFiles, "MASTER\ScripterUpdate.ini"), ProductMinor, "Default")
                    If CheckVersion <> "" AndAlso CBool(CheckVersion) Then
                        If Directory.Exists(NewPrefFilePath & My.Resources.cMsg_Old & My.Resources.Collection_Default & " " & My.Resources.cMsg_Copy) Then
                            FileIO.FileSystem.DeleteDirectory(NewPrefFilePath & My.Resources.cMsg_Old & My.Resources.Collection_Default & " " & My.Resources.cMsg_Copy, FileIO.DeleteDirectoryOption.DeleteAllContents)
                        End If
                        My.Computer.FileSystem.RenameDirectory(NewPrefFilePath & My.Resources.Collection_Default, My.Resources.cMsg_Old & My.Resources.Collection_Default & " " & My.Resources.cMsg_Copy)
                        FileIO.FileSystem.CopyDirectory(String.Concat(ProductFiles, "MASTER\", My.Resources.Collection_Default), DefaultCollection)
                    End If
                    My.Computer.Registry.SetValue(HKEY_CU_Path, "AppVersion", ProductMinor)
                End If

            Case "Learning Design Tool"
                ' On first setup, the prior major version's MASTER is located by its ID
                ' collection, checked in AppData first and then in the documents folder.
                If bCreated Then
                    'up to version 04, always drop ID because collection in flux anyway
                    If (Directory.Exists(UserAppData & Publisher & "\" & ProductName & "\" & ProductPriorMajor & "\" & "MASTER" & "\" & My.Resources.Collection_ID)) Then
                        PriorPath = UserAppData & Publisher & "\" & ProductName & "\" & ProductPriorMajor & "\MASTER\"
                    ElseIf (Directory.Exists(UserDocuments & Publisher & "\" & ProductName & "\" & ProductPriorMajor & "\" & "MASTER" & "\" & My.Resources.Collection_ID)) Then
                        PriorPath = UserDocuments & Publisher & "\" & ProductName & "\" & ProductPriorMajor & "\MASTER\"
                    End If
                    My.Computer.Registry.SetValue(HKEY_CU_Path, "zConvert", 1)
                End If

                ' The ID collection is created only when missing. It comes from the prior
                ' version's copy when one was found, otherwise from a copy of the current Default.
                If Not Directory.Exists(String.Concat(NewPrefFilePath, My.Resources.Collection_ID)) Then
                    If Not String.IsNullOrEmpty(PriorPath) Then
                        FileIO.FileSystem.CopyDirectory(PriorPath & My.Resources.Collection_ID,
                         String.Concat(NewPrefFilePath, My.Resources.Collection_ID))

                        ' After bringing the old ID collection across, these five named files are
                        ' replaced with the current Default's copies. All other files in the old
                        ' ID collection are kept.
                        DefaultFiles = Directory.GetFiles(NewPrefFilePath & My.Resources.Collection_Default)
                        For Each DefaultFile As String In DefaultFiles
                            OldFileName = Path.GetFileName(DefaultFile)
                            If OldFileName = "LDT_Audit_Reference.docx" Or OldFileName = "QuickStart.docx" Or OldFileName = "QuickStart.pdf" Or OldFileName = "LDT_Activity_Content_Blocks.ini" Or OldFileName = "LDT_Instructional_Content_Activities.txt" Then
                                FullPath = Path.Combine(NewPrefFilePath & My.Resources.Collection_ID, OldFileName)
                                ' A file of the same name already in the ID collection is
                                ' overwritten.
                                File.Copy(DefaultFile, FullPath, True)
                            End If
                        Next
                    Else
                        ' With no prior version, ID starts as a full copy of Default, so it
                        ' already holds the five files.
                        FileIO.FileSystem.CopyDirectory(NewPrefFilePath & My.Resources.Collection_Default,
                         String.Concat(NewPrefFilePath, My.Resources.Collection_ID))
                    End If
                End If

                If Not ProductMinor = My.Computer.Registry.GetValue(HKEY_CU_Path, "AppVersion", vbNullString) Then
                    ' Default is refreshed before ID because the ID refresh below copies its five
                    ' files out of the Default folder, which must already hold the master
                    ' versions.
                    CheckVersion = wApp.System.PrivateProfileString(String.Concat(ProductFiles, "MASTER\ApplicationUpdate.ini"), ProductMinor, "Default")
                    If CheckVersion <> "" AndAlso CBool(CheckVersion) Then
                        If Directory.Exists(NewPrefFilePath & My.Resources.cMsg_Old & My.Resources.Collection_Default & " " & My.Resources.cMsg_Copy) Then
                            FileIO.FileSystem.DeleteDirectory(NewPrefFilePath & My.Resources.cMsg_Old & My.Resources.Collection_Default & " " & My.Resources.cMsg_Copy, FileIO.DeleteDirectoryOption.DeleteAllContents)
                        End If
                        My.Computer.FileSystem.RenameDirectory(NewPrefFilePath & My.Resources.Collection_Default, My.Resources.cMsg_Old & My.Resources.Collection_Default & " " & My.Resources.cMsg_Copy)
                        FileIO.FileSystem.CopyDirectory(String.Concat(ProductFiles, "MASTER\", My.Resources.Collection_Default), DefaultCollection)
                    End If

                    ' Unlike Default, the ID collection is not replaced: it is backed up by
                    ' copying, then only the five named files are overwritten from Default, so
                    ' user content in ID stays in place.
                    CheckVersion = wApp.System.PrivateProfileString(String.Concat(ProductFiles, "MASTER\ApplicationUpdate.ini"), ProductMinor, "ID Collection")
                    If CheckVersion <> "" AndAlso CBool(CheckVersion) Then
                        If Directory.Exists(NewPrefFilePath & My.Resources.cMsg_Old & My.Resources.Collection_ID & " " & My.Resources.cMsg_Copy) Then
                            FileIO.FileSystem.DeleteDirectory(NewPrefFilePath & My.Resources.cMsg_Old & My.Resources.Collection_ID & " " & My.Resources.cMsg_Copy, FileIO.DeleteDirectoryOption.DeleteAllContents)
                        End If
                        FileIO.FileSystem.CopyDirectory(NewPrefFilePath & My.Resources.Collection_ID,
                         String.Concat(NewPrefFilePath, My.Resources.cMsg_Old & My.Resources.Collection_ID & " " & My.Resources.cMsg_Copy))

                        DefaultFiles = Directory.GetFiles(NewPrefFilePath & My.Resources.Collection_Default)
                        For Each DefaultFile As String In DefaultFiles
                            OldFileName = Path.GetFileName(DefaultFile)
                            If OldFileName = "LDT_Audit_Reference.docx" Or OldFileName = "QuickStart.docx" Or OldFileName = "QuickStart.pdf" Or OldFileName = "LDT_Activity_Content_Blocks.ini" Or OldFileName = "LDT_Instructional_Content_Activities.txt" Then
                                FullPath = Path.Combine(NewPrefFilePath & My.Resources.Collection_ID, OldFileName)
                                File.Copy(DefaultFile, FullPath, True)
                            End If
                        Next
                    End If
                    My.Computer.Registry.SetValue(HKEY_CU_Path, "AppVersion", ProductMinor)
                End If

            ' Other products get the Writers and Temp folders, but only when the install ships
            ' them and the user copy is missing.
            Case Else
                If Directory.Exists(String.Concat(ProductFiles, "MASTER\", My.Resources.Collection_Writers)) = True Then
                    If Directory.Exists(NewPrefFilePath & My.Resources.Collection_Writers) = False Then
                        FileIO.FileSystem.CopyDirectory(String.Concat(ProductFiles, "MASTER\", My.Resources.Collection_Writers),
                         String.Concat(NewPrefFilePath, My.Resources.Collection_Writers))
                    End If
                End If

                If Directory.Exists(String.Concat(ProductFiles, "MASTER\Temp")) = True Then
                    If Directory.Exists(NewPrefFilePath & "Temp") = False Then
                        FileIO.FileSystem.CopyDirectory(String.Concat(ProductFiles, "MASTER\Temp"),
                                                    String.Concat(NewPrefFilePath, "Temp"))
                    End If
                End If

                ' No collection refresh exists for these products; the minor version is only
                ' recorded.
                If Not ProductMinor = My.Computer.Registry.GetValue(HKEY_CU_Path, "AppVersion", vbNullString) Then
                    My.Computer.Registry.SetValue(HKEY_CU_Path, "AppVersion", ProductMinor)
                End If

        End Select

        ' True here means only that the gates at the top passed. Failures under On Error Resume
        ' Next do not change the result.
        Return True
    End Function

    ''' <summary>
    ''' Brings each user-made collection in MastersPath up to the current UI layout. MastersPath
    ''' must end in a backslash and contain the Default collection, since missing MY and Temp
    ''' folders and two sample files are copied from Default's UI. Built-in collections and folders
    ''' whose names start with Old are skipped, and each ini file in a custom collection's UI folder
    ''' is passed to UpdateINI. Errors are skipped, and the function returns True.
    ''' </summary>
    Public Function UpdateCustomCollections(ByRef autoRestore As Boolean, ByRef MastersPath As String) As Boolean

        ' This procedure is intended to copy all missing LDT UI files from the master files to the local user files.
        ' Primarily, this will be used only once - right after installation of addin. The goal is to make sure that
        ' newly added custom collections (which may have been created in the Master files) are null collections 
        ' meaning that they will reference Default Collection UI files (which in turn reference global 
        ' ThisDocument files and  SdtXML Store files, or use the "No Action Set"
        On Error Resume Next
        Dim SlashAT As Integer
        Dim FolderName As String
        Dim FileName As String
        NewBlocksRoutine() 'Call function to populate StyleArray which will be used to find missing elements.
        ' It is possible that a new key is added to a file, this will keep the key and undo the associated value
        ' by replacing it with the same value found in the master file.
        For Each CollectionPath As String In My.Computer.FileSystem.GetDirectories(MastersPath,
            Microsoft.VisualBasic.FileIO.SearchOption.SearchTopLevelOnly)
            ' Takes the folder's own name from the full path, as in the migration loop of
            ' LoadProductFiles.
            SlashAT = InStrRev(CollectionPath, "\")
            FolderName = Mid(CollectionPath, SlashAT + 1)
            If FolderName <> "" Then
                Select Case FolderName
                    ' Built-in collections fall into this empty case and are left untouched.
                    Case My.Resources.Collection_Default, My.Resources.Collection_Elegant,
                        My.Resources.Collection_Modern, My.Resources.Collection_Office365Colors,
                        My.Resources.Collection_Office365Cyan, My.Resources.Collection_Office365Grey,
                        My.Resources.Collection_Office365LtBlue, My.Resources.Collection_Office365Mono,
                        My.Resources.Collection_Narrow, My.Resources.Collection_Office365Refer '06-17-2021

                    Case Else
                        If FolderName.StartsWith("Old") Then
                            'Do Nothing it's probably Old Synonym of Default or some other
                            'original perhaps dated. Exclude those from transfer becuse they might be setups
                            'which should no longer exist due to changes in layout made in new version of file
                        Else
                            ' Only folders with a UI subfolder are treated as collections.
                            If Directory.Exists(MastersPath & FolderName & "\" & "UI") Then
                                ' Must create a ..\MY path in the event that users have created their own files there
                                ' If they are returning to an prior version, these may be lost without knowing about

                                If Not Directory.Exists(MastersPath & FolderName & "\" & "UI" &
                                "\" & "MY") Then
                                    ' The MY and Temp folders are copied from Default only when
                                    ' absent, so files a user placed there are not replaced.
                                    FileIO.FileSystem.CopyDirectory(MastersPath & My.Resources.Collection_Default & "\" & "UI" &
                                    "\" & "MY", MastersPath & FolderName & "\" & "UI" & "\" & "MY")
                                End If
                                ' Also, must insure a \Temp folder exists in new Version in event that our master Temp files were updated.
                                If Not Directory.Exists(MastersPath & FolderName &
                                                    "\" & "UI" & "\" & "Temp") Then
                                    FileIO.FileSystem.CopyDirectory(MastersPath & My.Resources.Collection_Default &
                                    "\" & "UI" & "\" & "Temp", MastersPath & FolderName & "\" & "UI" & "\" & "Temp")
                                End If
                                ' CopyFile without overwrite raises when the file already exists.
                                ' The error is skipped, so existing copies in the collection are
                                ' kept.
                                FileIO.FileSystem.CopyFile(MastersPath & My.Resources.Collection_Default & "\" & "TemplateDesign_EmptyWorkFile.txt", MastersPath & FolderName & "\" & "TemplateDesign_EmptyWorkFile.txt")
                                FileIO.FileSystem.CopyFile(MastersPath & My.Resources.Collection_Default & "\" & "UI" & "\" & "MY" & "\" & "Custom_TemplateDesign_Sample.txt", MastersPath & FolderName & "\" & "UI" & "\" & "MY" & "\" & "Custom_TemplateDesign_Sample.txt")

                                ' Top-level files of the collection's UI folder only; each is
                                ' matched by file name in UpdateINI.
                                For Each foundFile As String In My.Computer.FileSystem.
                                    GetFiles(MastersPath & FolderName & "\" & "UI" & "\")
                                    FileName = My.Computer.FileSystem.GetName(foundFile)
                                    'Purpose to update nested routine and replacement code (above) with added elements
                                    ' in a subsequent update of the application.
                                    'Reminder: Any Added Class Elements must be added to Default UI Grouped Classes
                                    '   File or be in the Source Block remaining in the Char Font Style Table and must
                                    '   be accounted for in the UpdateINI call just as the NewBlocksRoutine loads the
                                    '   group of custom elements added to the < name > Blocks groups
                                    UpdateINI(MastersPath, FolderName, foundFile, FileName)
                                Next
                            End If
                        End If
                End Select
            End If
        Next
        Return True
        If Err.Number <> 0 Then
            MsgBox(CStr(Err.Number) & Chr(13) & Err.Description)
        End If

    End Function

    ''' <summary>
    ''' Applies fixed edits to one ini file of a custom collection, chosen by its file name. Setting
    ''' PrivateProfileString adds a missing key or replaces its value, so running this twice on the
    ''' same file gives the same result. Files not named in a case are left alone, and the function
    ''' returns True in every case.
    ''' </summary>
    Private Function UpdateINI(ByRef MastersPath As String, ByRef folderName As String, ByRef foundFile As String, ByRef fileName As String) As Boolean
        Dim TempValue As String = Nothing


        'Specific code added to accommodate LGPro version 7.x.x.x
        Select Case fileName
            Case "LGPro_CB.ini"
                'Add new keys to [Controls] section
                '       [ILT Blocks] 25-27
                'vilt Blocks 14-16
                'Add ClkCustom keys To the [Controls] section
                '[Bundles]  Add listing bundlerbbons by older control names ClkBundleIcons1-6
                'remove 7-10 if used as was previous case
                'Add BundleTipText keys in the [Controls] section
                '   BundleTipText1-6  Nothing Currently Assigned
                'BundleFile keys are Nothing
                'BundleStyle keys are blank
                With wApp.System
                    ' Count is raised to cover the three added ILT entries Pic25 to Pic27. Keys
                    ' use two-digit numbers, the same form LoadStyleArray and UpdateCBini build
                    ' with Format(Ndx, "00").
                    .PrivateProfileString(foundFile, "ILT Blocks", "Count") = "27"
                    .PrivateProfileString(foundFile, "ILT Blocks", "Pic25Clik") = "ClkCustom1"
                    .PrivateProfileString(foundFile, "ILT Blocks", "Pic25File") = "zBlk_zLGPIconC1"
                    .PrivateProfileString(foundFile, "ILT Blocks", "Pic25Name") = "Custom 1"
                    .PrivateProfileString(foundFile, "ILT Blocks", "Pic25Style") = "zLGPIconC1"
                    .PrivateProfileString(foundFile, "ILT Blocks", "Pic26Clik") = "ClkCustom2"
                    .PrivateProfileString(foundFile, "ILT Blocks", "Pic26File") = "zBlk_zLGPIconC1"
                    .PrivateProfileString(foundFile, "ILT Blocks", "Pic26Name") = "Custom 2"
                    .PrivateProfileString(foundFile, "ILT Blocks", "Pic26Style") = "zLGPIconC2"
                    .PrivateProfileString(foundFile, "ILT Blocks", "Pic27Clik") = "ClkCustom3"
                    .PrivateProfileString(foundFile, "ILT Blocks", "Pic27File") = "zBlk_zLGPIconC1"
                    .PrivateProfileString(foundFile, "ILT Blocks", "Pic27Name") = "Custom 3"
                    .PrivateProfileString(foundFile, "ILT Blocks", "Pic27Style") = "zLGPIconC3"
                    ' The VILT section gains three entries, Pic14 to Pic16, in the same layout
                    ' with Count set to 16.
                    .PrivateProfileString(foundFile, "VILT Blocks", "Count") = "16"
                    .PrivateProfileString(foundFile, "VILT Blocks", "Pic14Clik") = "ClkCustom4"
                    .PrivateProfileString(foundFile, "VILT Blocks", "Pic14File") = "zBlk_zLGPIconC1"
                    .PrivateProfileString(foundFile, "VILT Blocks", "Pic14Name") = "Custom 4"
                    .PrivateProfileString(foundFile, "VILT Blocks", "Pic14Style") = "zLGPIconC4"
                    .PrivateProfileString(foundFile, "VILT Blocks", "Pic15Clik") = "ClkCustom5"
                    .PrivateProfileString(foundFile, "VILT Blocks", "Pic15File") = "zBlk_zLGPIconC1"
                    .PrivateProfileString(foundFile, "VILT Blocks", "Pic15Name") = "Custom 5"
                    .PrivateProfileString(foundFile, "VILT Blocks", "Pic15Style") = "zLGPIconC5"
                    .PrivateProfileString(foundFile, "VILT Blocks", "Pic16Clik") = "ClkCustom6"
                    .PrivateProfileString(foundFile, "VILT Blocks", "Pic16File") = "zBlk_zLGPIconC1"
                    .PrivateProfileString(foundFile, "VILT Blocks", "Pic16Name") = "Custom 6"
                    .PrivateProfileString(foundFile, "VILT Blocks", "Pic16Style") = "zLGPIconC6"

                    ' Six bundle slots are seeded with placeholder descriptions and files and
                    ' empty styles, replacing anything users had entered in those keys.
                    .PrivateProfileString(foundFile, "Bundles", "BundleDesc1") = "Nothing Assigned"
                    .PrivateProfileString(foundFile, "Bundles", "BundleDesc2") = "Nothing Assigned"
                    .PrivateProfileString(foundFile, "Bundles", "BundleDesc3") = "Nothing Assigned"
                    .PrivateProfileString(foundFile, "Bundles", "BundleDesc4") = "Nothing Assigned"
                    .PrivateProfileString(foundFile, "Bundles", "BundleDesc5") = "Nothing Assigned"
                    .PrivateProfileString(foundFile, "Bundles", "BundleDesc6") = "Nothing Assigned"
                    .PrivateProfileString(foundFile, "Bundles", "BundleFile1") = "Nothing"
                    .PrivateProfileString(foundFile, "Bundles", "BundleFile2") = "Nothing"
                    .PrivateProfileString(foundFile, "Bundles", "BundleFile3") = "Nothing"
                    .PrivateProfileString(foundFile, "Bundles", "BundleFile4") = "Nothing"
                    .PrivateProfileString(foundFile, "Bundles", "BundleFile5") = "Nothing"
                    .PrivateProfileString(foundFile, "Bundles", "BundleFile6") = "Nothing"
                    .PrivateProfileString(foundFile, "Bundles", "BundleStyle1") = ""
                    .PrivateProfileString(foundFile, "Bundles", "BundleStyle2") = ""
                    .PrivateProfileString(foundFile, "Bundles", "BundleStyle3") = ""
                    .PrivateProfileString(foundFile, "Bundles", "BundleStyle4") = ""
                    .PrivateProfileString(foundFile, "Bundles", "BundleStyle5") = ""
                    .PrivateProfileString(foundFile, "Bundles", "BundleStyle6") = ""

                End With

            Case "LGPro_BI_Img.ini"
                'Add zLGPIconTrainerNote Style which has the value taken from prior existing file zLGPIconTrainerNote for Style
                'also, add zLGPIconInfo Style which has value from above file but this value has been removed and moved to
                '   LGPro_Pic_Icon_Img.ini as the file key

                'Get value from key to be removed after updating value in key which replaces removed key
                TempValue = wApp.System.PrivateProfileString(foundFile, "Content Blocks", "zLGPIconTrainerNote")
                'Add new key which has the value of removed key where the new deals with an added LGPro Block
                wApp.System.PrivateProfileString(foundFile, "Content Blocks", "zLGPIconInfo") = TempValue

                ' PicHolder takes the file name this same collection's LGPro_CB.ini lists as ILT
                ' Pic13File. The LGPro_CB.ini case only writes Pic25 and above, so it does not
                ' matter which of the two files GetFiles returns first.
                TempValue = wApp.System.PrivateProfileString(String.Concat(MastersPath, folderName, "\UI\LGPro_CB.ini"),
                "ILT Blocks", "Pic13File")
                wApp.System.PrivateProfileString(foundFile, "Content Blocks", "zLGPIconPicHolder") = TempValue

            Case "LGPro_Col_3_Shd.ini"
                '[Content Blocks]
                'zLGPIconInfo-16777215  replace the value with the color code value of the key dition
                'zLGPIconPicHolder=Nothing Drawn  replace the value with Nothing
                wApp.System.PrivateProfileString(foundFile, "Content Blocks", "zLGPIconInfo") = "16777215"
                wApp.System.PrivateProfileString(foundFile, "Content Blocks", "zLGPIconPicHolder") = "Nothing"
            ' This file is overwritten outright with Default's copy, discarding any edits in the
            ' custom collection.
            Case "LGPro_MY_Script_Icons.ini"
                FileIO.FileSystem.CopyFile(String.Concat(MastersPath,
                     My.Resources.Collection_Default, "\" & "UI" & "\", fileName),
                     String.Concat(MastersPath, folderName, "\" & "UI" & "\",
                     fileName), True)
            ' Sets the ribbon image keys for the six bundle buttons and the group and menu keys to
            ' fixed names, replacing existing values.
            Case "LGPro_RI_Img.ini"
                'Using values for recd in styletable containing style for autonum field, if future updates find other
                ' values contained in this file other than the first 6 to be incorrect, then change
                With wApp.System
                    .PrivateProfileString(foundFile, "Content Blocks", "ClkBundle1") = "LGP17_Nbr01"
                    .PrivateProfileString(foundFile, "Content Blocks", "ClkBundle2") = "LGP17_Nbr02"
                    .PrivateProfileString(foundFile, "Content Blocks", "ClkBundle3") = "LGP17_Nbr03"
                    .PrivateProfileString(foundFile, "Content Blocks", "ClkBundle4") = "LGP17_Nbr04"
                    .PrivateProfileString(foundFile, "Content Blocks", "ClkBundle5") = "LGP17_Nbr05"
                    .PrivateProfileString(foundFile, "Content Blocks", "ClkBundle6") = "LGP17_Nbr06"
                    .PrivateProfileString(foundFile, "Content Blocks", "Group4") = "LGP24_Tag"
                    .PrivateProfileString(foundFile, "Content Blocks", "ClkTAG") = "LGP24_TaG"
                    .PrivateProfileString(foundFile, "Content Blocks", "Group5") = "LGPro_ILT_Blocks"
                    .PrivateProfileString(foundFile, "Content Blocks", "ContentBlockMenu") = "LGPro_ILT_Blocks"
                    .PrivateProfileString(foundFile, "Content Blocks", "vILTContentBlockMenu") = "LGPro_VILT_Blocks"
                    .PrivateProfileString(foundFile, "Content Blocks", "Bundles") = "LGPro_Bundles"
                    .PrivateProfileString(foundFile, "Content Blocks", "Group5a") = "LGP24_ICues"
                    .PrivateProfileString(foundFile, "Content Blocks", "ClkICuesDialog") = "LGP24_ICues"
                    .PrivateProfileString(foundFile, "Content Blocks", "ClkNavPane") = "LGP24_Compass"
                End With

            Case "LGPro_RI_Nme.ini"
                'Static bundle names replace strings that have been edited by users in the following keys
                'Using values for recd in styletable containing style for autonum field, if future updates find other
                ' values contained in this file other than the first 6 to be incorrect, then change
                With wApp.System
                    .PrivateProfileString(foundFile, "Content Blocks", "ClkBundle1") = "Content Bundle"
                    .PrivateProfileString(foundFile, "Content Blocks", "ClkBundle2") = "Content Bundle"
                    .PrivateProfileString(foundFile, "Content Blocks", "ClkBundle3") = "Content Bundle"
                    .PrivateProfileString(foundFile, "Content Blocks", "ClkBundle4") = "Content Bundle"
                    .PrivateProfileString(foundFile, "Content Blocks", "ClkBundle5") = "Content Bundle"
                    .PrivateProfileString(foundFile, "Content Blocks", "ClkBundle6") = "Content Bundle"
                    .PrivateProfileString(foundFile, "Content Blocks", "OpenBundlesRibbon") = "Show Bundles Ribbon"
                    .PrivateProfileString(foundFile, "Content Blocks", "CloseBundlesRibbon") = "Close Bundles Ribbon"

                End With
            ' Both keys are set to False.
            Case "LGPro_RI_ShowLabel.ini"
                'Adds LGP24_ICues and LGP24_Compass keys to the Controls section of a new custom collection
                'preventing duplicate error
                With wApp.System
                    .PrivateProfileString(foundFile, "Controls", "ClkICuesDialog") = "False"
                    .PrivateProfileString(foundFile, "Controls", "ClkNavPane") = "False"
                End With

            ' The six bundle tips are reset to the same fixed text.
            Case "LGPro_RI_Tip.ini"
                'Demote addition of Tip (Prior the function added the key "As Used Here") to static "Nothing Currently Assigned"
                'commented out because of errors in .. style checker and not useful.  Only value loaded here. (4/28/18)
                With wApp.System
                    .PrivateProfileString(foundFile, "Content Blocks", "ClkBundle1") = "Nothing Currently Assigned"
                    .PrivateProfileString(foundFile, "Content Blocks", "ClkBundle2") = "Nothing Currently Assigned"
                    .PrivateProfileString(foundFile, "Content Blocks", "ClkBundle3") = "Nothing Currently Assigned"
                    .PrivateProfileString(foundFile, "Content Blocks", "ClkBundle4") = "Nothing Currently Assigned"
                    .PrivateProfileString(foundFile, "Content Blocks", "ClkBundle5") = "Nothing Currently Assigned"
                    .PrivateProfileString(foundFile, "Content Blocks", "ClkBundle6") = "Nothing Currently Assigned"
                End With
            ' All six bundle buttons are set to True in the visibility file.
            Case "LGPro_RI_Vis.ini"
                With wApp.System
                    .PrivateProfileString(foundFile, "Content Blocks", "ClkBundle1") = "True"
                    .PrivateProfileString(foundFile, "Content Blocks", "ClkBundle2") = "True"
                    .PrivateProfileString(foundFile, "Content Blocks", "ClkBundle3") = "True"
                    .PrivateProfileString(foundFile, "Content Blocks", "ClkBundle4") = "True"
                    .PrivateProfileString(foundFile, "Content Blocks", "ClkBundle5") = "True"
                    .PrivateProfileString(foundFile, "Content Blocks", "ClkBundle6") = "True"
                End With
            ' Any other file in the UI folder is left unchanged.
            Case Else
                Return True
        End Select
        Return True
    End Function

    ''' <summary>
    ''' Copies the [Pref] section key by key from the old preferences ini into the new one. In the
    ''' first group each key is copied as is, so a key the old file lacks reads as empty and that
    ''' empty text is written; IncCopyright is then reset to True. In the second group a key is
    ''' copied only where the old file has a value, so the new file keeps its own defaults for keys
    ''' older versions did not have.
    ''' </summary>
    Private Function TransferPriorPreferences(ByRef OldPrefFile As String, ByRef NewPrefFile As String) As Boolean
        With wApp.System
            .PrivateProfileString(NewPrefFile, "Pref", "Borders") = .PrivateProfileString(OldPrefFile, "Pref", "Borders")
            .PrivateProfileString(NewPrefFile, "Pref", "Objective") = .PrivateProfileString(OldPrefFile, "Pref", "Objective")
            .PrivateProfileString(NewPrefFile, "Pref", "OddPage") = .PrivateProfileString(OldPrefFile, "Pref", "OddPage")
            .PrivateProfileString(NewPrefFile, "Pref", "Revision") = .PrivateProfileString(OldPrefFile, "Pref", "Revision")
            .PrivateProfileString(NewPrefFile, "Pref", "IncCopyright") = .PrivateProfileString(OldPrefFile, "Pref", "IncCopyright")

            ' If for some reason the file previously had no value for this key, it is now set to true
            If .PrivateProfileString(NewPrefFile, "Pref", "IncCopyright") = vbNullString Then _
            .PrivateProfileString(NewPrefFile, "Pref", "IncCopyright") = CStr(True)
            .PrivateProfileString(NewPrefFile, "Pref", "Time") = .PrivateProfileString(OldPrefFile, "Pref", "Time")
            .PrivateProfileString(NewPrefFile, "Pref", "Update") = .PrivateProfileString(OldPrefFile, "Pref", "Update")
            .PrivateProfileString(NewPrefFile, "Pref", "Absolute") = .PrivateProfileString(OldPrefFile, "Pref", "Absolute")
            .PrivateProfileString(NewPrefFile, "Pref", "Restart") = .PrivateProfileString(OldPrefFile, "Pref", "Restart")
            .PrivateProfileString(NewPrefFile, "Pref", "Sequential") = .PrivateProfileString(OldPrefFile, "Pref", "Sequential")
            .PrivateProfileString(NewPrefFile, "Pref", "Column2") = .PrivateProfileString(OldPrefFile, "Pref", "Column2")
            .PrivateProfileString(NewPrefFile, "Pref", "Column3") = .PrivateProfileString(OldPrefFile, "Pref", "Column3")
            .PrivateProfileString(NewPrefFile, "Pref", "LogoFile") = .PrivateProfileString(OldPrefFile, "Pref", "LogoFile")
            .PrivateProfileString(NewPrefFile, "Pref", "PrefCollection") = .PrivateProfileString(OldPrefFile, "Pref", "PrefCollection")
            .PrivateProfileString(NewPrefFile, "Pref", "Copyright") = .PrivateProfileString(OldPrefFile, "Pref", "Copyright")
            .PrivateProfileString(NewPrefFile, "Pref", "ColLabelBorder") = .PrivateProfileString(OldPrefFile, "Pref", "ColLabelBorder")
            .PrivateProfileString(NewPrefFile, "Pref", "RevisionText") = .PrivateProfileString(OldPrefFile, "Pref", "RevisionText")
            .PrivateProfileString(NewPrefFile, "Pref", "SyncPageRef") = .PrivateProfileString(OldPrefFile, "Pref", "SyncPageRef")
            .PrivateProfileString(NewPrefFile, "Pref", "ScriptIconHeight") = .PrivateProfileString(OldPrefFile, "Pref", "ScriptIconHeight")

            ' Guarded copy: an empty old value leaves the new file's value in place.
            If .PrivateProfileString(OldPrefFile, "Pref", "ObjFGOnly") <> vbNullString Then .PrivateProfileString(NewPrefFile, "Pref", "ObjFGOnly") = .PrivateProfileString(OldPrefFile, "Pref", "ObjFGOnly")
            If .PrivateProfileString(OldPrefFile, "Pref", "TimeFGOnly") <> vbNullString Then .PrivateProfileString(NewPrefFile, "Pref", "TimeFGOnly") = .PrivateProfileString(OldPrefFile, "Pref", "TimeFGOnly")
            If .PrivateProfileString(OldPrefFile, "Pref", "TimeRecalc") <> vbNullString Then .PrivateProfileString(NewPrefFile, "Pref", "TimeRecalc") = .PrivateProfileString(OldPrefFile, "Pref", "TimeRecalc")
            If .PrivateProfileString(OldPrefFile, "Pref", "LocalHelp") <> vbNullString Then .PrivateProfileString(NewPrefFile, "Pref", "LocalHelp") = .PrivateProfileString(OldPrefFile, "Pref", "LocalHelp")
            If .PrivateProfileString(OldPrefFile, "Pref", "NavAuto") <> vbNullString Then .PrivateProfileString(NewPrefFile, "Pref", "NavAuto") = .PrivateProfileString(OldPrefFile, "Pref", "NavAuto")
            If .PrivateProfileString(OldPrefFile, "Pref", "ScriptAuto") <> vbNullString Then .PrivateProfileString(NewPrefFile, "Pref", "ScriptAuto") = .PrivateProfileString(OldPrefFile, "Pref", "ScriptAuto")
            If .PrivateProfileString(OldPrefFile, "Pref", "Outliner") <> vbNullString Then .PrivateProfileString(NewPrefFile, "Pref", "Outliner") = .PrivateProfileString(OldPrefFile, "Pref", "Outliner")
            If .PrivateProfileString(OldPrefFile, "Pref", "MLAssist") <> vbNullString Then .PrivateProfileString(NewPrefFile, "Pref", "MLAssist") = .PrivateProfileString(OldPrefFile, "Pref", "MLAssist")
            If .PrivateProfileString(OldPrefFile, "Pref", "BlockAssist") <> vbNullString Then .PrivateProfileString(NewPrefFile, "Pref", "BlockAssist") = .PrivateProfileString(OldPrefFile, "Pref", "BlockAssist")
            If .PrivateProfileString(OldPrefFile, "Pref", "Prompts") <> vbNullString Then .PrivateProfileString(NewPrefFile, "Pref", "Prompts") = .PrivateProfileString(OldPrefFile, "Pref", "Prompts")
            If .PrivateProfileString(OldPrefFile, "Pref", "ICuesWidth") <> vbNullString Then .PrivateProfileString(NewPrefFile, "Pref", "ICuesWidth") = .PrivateProfileString(OldPrefFile, "Pref", "ICuesWidth")
            If .PrivateProfileString(OldPrefFile, "Pref", "NavWidth") <> vbNullString Then .PrivateProfileString(NewPrefFile, "Pref", "NavWidth") = .PrivateProfileString(OldPrefFile, "Pref", "NavWidth")
            If .PrivateProfileString(OldPrefFile, "Pref", "ILTHeight") <> vbNullString Then .PrivateProfileString(NewPrefFile, "Pref", "ILTHeight") = .PrivateProfileString(OldPrefFile, "Pref", "ILTHeight")
            If .PrivateProfileString(OldPrefFile, "Pref", "VILTHeight") <> vbNullString Then .PrivateProfileString(NewPrefFile, "Pref", "VILTHeight") = .PrivateProfileString(OldPrefFile, "Pref", "VILTHeight")
            If .PrivateProfileString(OldPrefFile, "Pref", "CustHeight") <> vbNullString Then .PrivateProfileString(NewPrefFile, "Pref", "CustHeight") = .PrivateProfileString(OldPrefFile, "Pref", "CustHeight")
            If .PrivateProfileString(OldPrefFile, "Pref", "CustParts") <> vbNullString Then .PrivateProfileString(NewPrefFile, "Pref", "CustParts") = .PrivateProfileString(OldPrefFile, "Pref", "CustParts")
            If .PrivateProfileString(OldPrefFile, "Pref", "CustModify") <> vbNullString Then .PrivateProfileString(NewPrefFile, "Pref", "CustModify") = .PrivateProfileString(OldPrefFile, "Pref", "CustModify")
            If .PrivateProfileString(OldPrefFile, "Pref", "SpecPane") <> vbNullString Then .PrivateProfileString(NewPrefFile, "Pref", "SpecPane") = .PrivateProfileString(OldPrefFile, "Pref", "SpecPane")
        End With

        Return True

    End Function
    ''' <summary>
    ''' Builds StyleArray from the four block sections of the Office365Colors collection's
    ''' LGPro_CB.ini. That path is set only when the product's install has a MASTER folder, so
    ''' PerformManagerDuties must have filled it before this runs.
    ''' </summary>
    Private Sub NewBlocksRoutine()

        Dim CollStr As String = Office365ColorsCollection & "UI\" & "LGPro_CB.ini" 'Using most current version, all were replicated up to and through 7.0 versions
        StyleArray = New List(Of String)
        LoadStyleArray(CollStr, "ILT Blocks")
        LoadStyleArray(CollStr, "Custom Blocks")
        LoadStyleArray(CollStr, "Other Blocks")
        LoadStyleArray(CollStr, "Module Page Blocks")
        ' Sorted after all four sections are loaded, so entries from different sections are
        ' interleaved by block name.
        StyleArray.Sort() 'Considering problems with code when trying to find codes in LGPro_Col_3_Shd, must sort list 

    End Sub

    ''' <summary>
    ''' Appends one entry per PicNN block of the given section, in the form Name,Style,File,Clik.
    ''' StyleArray must already be a list. The function returns True even after an error; the error
    ''' is only shown in a message box.
    ''' </summary>
    Private Function LoadStyleArray(ByRef CollName As String, ByRef GrpName As String) As Boolean
        Dim PicNumber, TheStyleName, TheBlockName, TheStyleFile, Clicked As String
        Dim RecCnt As Integer
        Dim Ndx As Integer
        On Error GoTo Bail
        With wApp.System
            ' Count is stored as text and converted implicitly. A missing or non-numeric Count
            ' raises, and the jump to Bail shows the message with no entries added for this
            ' section.
            RecCnt = .PrivateProfileString(CollName, GrpName, "Count")
            For Ndx = 1 To RecCnt
                ' For Ndx 7 this gives 07, so the keys read are Pic07Style, Pic07Name, Pic07File
                ' and Pic07Clik.
                PicNumber = Format(Ndx, "00")
                TheStyleName = .PrivateProfileString(CollName, GrpName, "Pic" & PicNumber & "Style")
                TheBlockName = .PrivateProfileString(CollName, GrpName, "Pic" & PicNumber & "Name")
                TheStyleFile = .PrivateProfileString(CollName, GrpName, "Pic" & PicNumber & "File")
                Clicked = .PrivateProfileString(CollName, GrpName, "Pic" & PicNumber & "Clik")
                ' Example entry: Name X, Style S, File F and Clik C are stored as X,S,F,C.
                StyleArray.Add(TheBlockName & "," & TheStyleName & "," & TheStyleFile & "," & Clicked)
            Next
        End With
' Also reached normally after the loop, when Err.Number is 0 and nothing is shown.
Bail:
        If Err.Number <> 0 Then
            MsgBox(Err.Description)
        End If
        Return True
    End Function

    ''' <summary>
    ''' Rewrites each block's PicNNFile in an LGPro_CB.ini from the style-to-file map in
    ''' LGPro_BI_Img.ini in the same folder. Each of the four sections is walked from 1 to its
    ''' Count, and a file value is replaced only when the style has a non-empty entry in [Content
    ''' Blocks]. There is no error handler, so a non-numeric Count raises to the caller.
    ''' </summary>
    Private Function UpdateCBini(ByRef CollName As String) As Boolean
        Dim PicNumber, StyleString, StyleFile As String
        ' The map file is found by swapping the file name within the same path, so CollName must
        ' end in LGPro_CB.ini.
        Dim ListPath As String = Replace(CollName, "LGPro_CB.ini", "LGPro_BI_Img.ini")
        Dim RecCnt As Integer
        Dim Ndx As Integer
        With wApp.System
            RecCnt = .PrivateProfileString(CollName, "ILT Blocks", "Count")
            For Ndx = 1 To RecCnt
                PicNumber = Format(Ndx, "00")
                StyleString = .PrivateProfileString(CollName, "ILT Blocks", "Pic" & PicNumber & "Style")
                StyleFile = .PrivateProfileString(ListPath, "Content Blocks", StyleString)
                ' Example: if Pic03Style is S and [Content Blocks] in the map holds S=F, Pic03File
                ' becomes F; with no entry for S, Pic03File keeps its value.
                If Not String.IsNullOrEmpty(StyleFile) Then .PrivateProfileString(CollName, "ILT Blocks", "Pic" & PicNumber & "File") = StyleFile
            Next
            RecCnt = .PrivateProfileString(CollName, "Custom Blocks", "Count")
            For Ndx = 1 To RecCnt
                PicNumber = Format(Ndx, "00")
                StyleString = .PrivateProfileString(CollName, "Custom Blocks", "Pic" & PicNumber & "Style")
                StyleFile = .PrivateProfileString(ListPath, "Content Blocks", StyleString)
                If Not String.IsNullOrEmpty(StyleFile) Then .PrivateProfileString(CollName, "Custom Blocks", "Pic" & PicNumber & "File") = StyleFile
            Next
            RecCnt = .PrivateProfileString(CollName, "Other Blocks", "Count")
            For Ndx = 1 To RecCnt
                PicNumber = Format(Ndx, "00")
                StyleString = .PrivateProfileString(CollName, "Other Blocks", "Pic" & PicNumber & "Style")
                StyleFile = .PrivateProfileString(ListPath, "Content Blocks", StyleString)
                If Not String.IsNullOrEmpty(StyleFile) Then .PrivateProfileString(CollName, "Other Blocks", "Pic" & PicNumber & "File") = StyleFile
            Next
            RecCnt = .PrivateProfileString(CollName, "Module Page Blocks", "Count")
            For Ndx = 1 To RecCnt
                PicNumber = Format(Ndx, "00")
                StyleString = .PrivateProfileString(CollName, "Module Page Blocks", "Pic" & PicNumber & "Style")
                StyleFile = .PrivateProfileString(ListPath, "Content Blocks", StyleString)
                If Not String.IsNullOrEmpty(StyleFile) Then .PrivateProfileString(CollName, "Module Page Blocks", "Pic" & PicNumber & "File") = StyleFile
            Next
        End With
        Return True
    End Function

    ''' <summary>
    ''' Called for a product whose install has no MASTER folder. It returns True and touches no
    ''' files.
    ''' </summary>
    Private Function RemoveProductFiles() As Boolean

        Return True
    End Function
    Private Sub ThisAddIn_Shutdown() Handles Me.Shutdown
    End Sub

    ''' <summary>
    ''' Keeps the factory in Globals.Factory, where InitializeControls later reads it to create the
    ''' task pane and smart tag collections.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>
    Public Sub New(ByVal factory As Global.Microsoft.Office.Tools.Word.ApplicationFactory, ByVal serviceProvider As Global.System.IServiceProvider)
        MyBase.New(factory, serviceProvider, "AddIn", "ThisAddIn")
        Globals.Factory = factory
    End Sub

    ''' <summary>
    ''' Runs before Startup: it binds Application to the host's Word object and sets
    ''' Globals.ThisAddIn, which PerformManagerDuties reads through Globals.ThisAddIn.Application.
    ''' The controls must exist before data binding calls BeginInit on them.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "14.0.0.0"),
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>
    Protected Overrides Sub Initialize()
        MyBase.Initialize()
        Me.Application = Me.GetHostItem(Of Global.Microsoft.Office.Interop.Word.Application)(GetType(Global.Microsoft.Office.Interop.Word.Application), "Application")
        Globals.ThisAddIn = Me
        Global.System.Windows.Forms.Application.EnableVisualStyles()
        Me.InitializeCachedData()
        Me.InitializeControls()
        Me.InitializeComponents()
        Me.InitializeData()
    End Sub

    ''' <summary>
    ''' OnStartup raises Startup, which runs ThisAddIn_Startup and with it the whole product setup.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "14.0.0.0"),
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>
    Protected Overrides Sub FinishInitialization()
        Me.OnStartup()
    End Sub

    ''' <summary>
    ''' The binding step is bracketed by BeginInitialization and EndInitialization.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "14.0.0.0"),
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>
    Protected Overrides Sub InitializeDataBindings()
        Me.BeginInitialization()
        Me.BindToData()
        Me.EndInitialization()
    End Sub

    ''' <summary>
    ''' Cached data is filled only when a data host exists and its cache is initialized.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "14.0.0.0"),
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>
    Private Sub InitializeCachedData()
        If (Not (Me.DataHost) Is Nothing) AndAlso Me.DataHost.IsCacheInitialized Then
            Me.DataHost.FillCachedData(Me)
        End If
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "14.0.0.0"),
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>
    Private Sub InitializeData()
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "14.0.0.0"),
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>
    Private Sub BindToData()
    End Sub

    ''' <summary>
    ''' StartCaching, StopCaching, IsCached and NeedsFill pass this instance and the member name
    ''' straight to DataHost.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>
    Private Sub StartCaching(ByVal MemberName As String)
        Me.DataHost.StartCaching(Me, MemberName)
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>
    Private Sub StopCaching(ByVal MemberName As String)
        Me.DataHost.StopCaching(Me, MemberName)
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>
    Private Function IsCached(ByVal MemberName As String) As Boolean
        Return Me.DataHost.IsCached(Me, MemberName)
    End Function

    ''' <summary>
    ''' Opens initialization on the add-in first and on the two collections after it.
    ''' EndInitialization closes them in reverse order.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "14.0.0.0"),
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>
    Private Sub BeginInitialization()
        Me.BeginInit()
        Me.CustomTaskPanes.BeginInit()
        Me.VstoSmartTags.BeginInit()
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "14.0.0.0"),
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>
    Private Sub EndInitialization()
        Me.VstoSmartTags.EndInit()
        Me.CustomTaskPanes.EndInit()
        Me.EndInit()
    End Sub

    ''' <summary>
    ''' Both collections are created from the factory stored by the constructor, so the constructor
    ''' must run first.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "14.0.0.0"),
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>
    Private Sub InitializeControls()
        Me.CustomTaskPanes = Globals.Factory.CreateCustomTaskPaneCollection(Nothing, Nothing, "CustomTaskPanes", "CustomTaskPanes", Me)
        Me.VstoSmartTags = Globals.Factory.CreateSmartTagCollection(Nothing, Nothing, "VstoSmartTags", "VstoSmartTags", Me)
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "14.0.0.0"),
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>
    Private Sub InitializeComponents()
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>
    Private Function NeedsFill(ByVal MemberName As String) As Boolean
        Return Me.DataHost.NeedsFill(Me, MemberName)
    End Function

    ''' <summary>
    ''' Disposes the collections created in InitializeControls before the base shutdown runs.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "14.0.0.0"),
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>
    Protected Overrides Sub OnShutdown()
        Me.VstoSmartTags.Dispose()
        Me.CustomTaskPanes.Dispose()
        MyBase.OnShutdown()
    End Sub

End Class
