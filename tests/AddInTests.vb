Imports System.ComponentModel.Design
Imports System.IO
Imports System.Reflection
Imports Microsoft.Office.Interop.Word
Imports Microsoft.Win32
Imports Xunit

' The registry, HOME and the install folder are shared by the whole process.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each test starts and ends with no publisher keys, no user files and no install. The README's test
''' command points HOME and MONO_REGISTRY_PATH at temporary folders.
''' </summary>
Public MustInherit Class AddInTests
    Implements IDisposable
    Protected Shared ReadOnly AppData As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
    Protected Shared ReadOnly Profile As String = Environment.GetFolderPath(Environment.SpecialFolder.UserProfile)
    Protected ReadOnly Word As New Application()

    Protected Sub New()
        Dispose()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Registry.LocalMachine.DeleteSubKeyTree("Software\CyvoZa", False)
        Registry.CurrentUser.DeleteSubKeyTree("Software\CyvoZa", False)
        For Each folder In {AppData & "/CyvoZa", Profile & "/Documents", "/CyvoZa"}
            If Directory.Exists(folder) Then Directory.Delete(folder, True)
        Next
    End Sub

    ''' <summary>
    ''' Registers a product as its installer does and answers its install folder, ProductFiles
    ''' under Mono, where the key name reaches the add-in in lower case.
    ''' </summary>
    Protected Shared Function Register(product As String, Optional minor As String = "7.1", Optional loadBehavior As Integer = 3, Optional masters As Integer = 3) As String
        Using key = Registry.LocalMachine.CreateSubKey("Software\CyvoZa\Add-in Manager Word\" & product)
            key.SetValue("Major Version", 7)
            key.SetValue("Minor Version", minor)
            key.SetValue("ProductAddin", "Product.dotm")
            key.SetValue("LoadBehavior", loadBehavior)
            key.SetValue("ProductMasters", masters)
            key.SetValue("ProductIcon", "Product.ico")
        End Using
        Return "/CyvoZa/" & product.ToLower() & "/7.0/"
    End Function

    ''' <summary>
    ''' Starts the add-in as the example host does.
    ''' </summary>
    Protected Function Start() As LDT.ThisAddIn
        Dim services As New ServiceContainer()
        services.AddService(GetType(Application), Word)
        Dim addIn As New LDT.ThisAddIn(New Microsoft.Office.Tools.Word.ApplicationFactory(), services)
        addIn.RunStartup()
        Return addIn
    End Function

    ''' <summary>
    ''' Mono lowers registry key names, so from Word's start every product takes LoadProductFiles'
    ''' last branch. To run a named branch, the product is registered with ProductMasters 0 (the
    ''' start sets every field but copies nothing); then ProductName is set as Windows' registry
    ''' keeps it, LoadMasters to 3, and LoadProductFiles is called.
    ''' </summary>
    Protected Shared Sub LoadProductFiles(addIn As LDT.ThisAddIn, product As String)
        Dim flags = BindingFlags.Instance Or BindingFlags.NonPublic
        GetType(LDT.ThisAddIn).GetField("ProductName", flags).SetValue(addIn, product)
        GetType(LDT.ThisAddIn).GetField("LoadMasters", flags).SetValue(addIn, 3)
        GetType(LDT.ThisAddIn).GetMethod("LoadProductFiles", flags).Invoke(addIn, Nothing)
    End Sub

    Protected Shared Sub Write(file As String, Optional text As String = "")
        Directory.CreateDirectory(Path.GetDirectoryName(file))
        IO.File.WriteAllText(file, text)
    End Sub

    Protected Function Ini(file As String, section As String, key As String) As String
        Return Word.System.PrivateProfileString(file, section, key)
    End Function

    Protected Shared Function UserValue(name As String, Optional key As String = "") As Object
        Return Registry.GetValue("HKEY_CURRENT_USER\Software\CyvoZa" & key, name, Nothing)
    End Function

    Protected Shared Sub SetUserValue(name As String, value As String, Optional key As String = "")
        Registry.SetValue("HKEY_CURRENT_USER\Software\CyvoZa" & key, name, value)
    End Sub
End Class
