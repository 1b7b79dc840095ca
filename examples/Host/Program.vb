' Does Word's part and no more: starts the add-in with the Word stand-in as Word's runtime does,
' prints Word's add-in list, and shuts the add-in down.
Imports System.ComponentModel.Design
Imports Microsoft.Office.Interop.Word

Module Program

    Sub Main()
        Dim word As New Application()
        Dim services As New ServiceContainer()
        services.AddService(GetType(Application), word)
        Dim addIn As New LDT.ThisAddIn(New Microsoft.Office.Tools.Word.ApplicationFactory(), services)
        addIn.RunStartup()
        Console.WriteLine("Word's add-ins: {0}", word.AddIns.Count)
        For ndx As Integer = 1 To word.AddIns.Count
            Console.WriteLine("{0}  in {1}  installed: {2}", word.AddIns(ndx).Name, word.AddIns(ndx).Path, word.AddIns(ndx).Installed)
        Next
        addIn.RunShutdown()
    End Sub

End Module
