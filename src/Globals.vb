''' <summary>
''' Where the add-in's code reaches the running add-in and the runtime's factory; set by ThisAddIn's
''' constructor and Initialize.
''' </summary>
Friend NotInheritable Class Globals

    Private Sub New()
    End Sub

    Friend Shared Property ThisAddIn As ThisAddIn

    Friend Shared Property Factory As Global.Microsoft.Office.Tools.Word.ApplicationFactory

End Class
