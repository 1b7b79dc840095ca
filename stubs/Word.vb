' Stand-in for Word's object model (Microsoft.Office.Interop.Word and Microsoft.Office.Core), which
' can't be had here. Only the members the add-in calls: version, build, UI language, the user
' templates path, the add-in list, and the INI files that Word reads and writes for its macros.
Imports IniParser

Namespace Microsoft.Office.Core

    Public Enum MsoAppLanguageID
        msoLanguageIDUI = 2
    End Enum

    Public Class LanguageSettings
        Private UILanguage As Integer = 1033

        Public Property LanguageID(ID As MsoAppLanguageID) As Integer
            Get
                Return UILanguage
            End Get
            Set(value As Integer)
                UILanguage = value
            End Set
        End Property
    End Class

End Namespace

Namespace Microsoft.Office.Interop.Word

    Public Enum WdDefaultFilePath
        wdUserTemplatesPath = 2
    End Enum

    Public Class Application
        Public Property Version As String = "16.0"
        Public Property Build As String = "16.0.4266.1001"
        Public ReadOnly Property LanguageSettings As New Microsoft.Office.Core.LanguageSettings
        Public ReadOnly Property Options As New Options
        Public ReadOnly Property AddIns As New AddIns
        Public ReadOnly Property System As New WordSystem
    End Class

    Public Class Options
        Private UserTemplates As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Microsoft", "Templates")

        Public Property DefaultFilePath(Path As WdDefaultFilePath) As String
            Get
                Return UserTemplates
            End Get
            Set(value As String)
                UserTemplates = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Word's list of global templates and add-ins, indexed from 1.
    ''' </summary>
    Public Class AddIns
        Friend ReadOnly Items As New List(Of AddIn)

        Public ReadOnly Property Count As Integer
            Get
                Return Items.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Integer) As AddIn
            Get
                Return Items(Index - 1)
            End Get
        End Property

        Public Function Add(FileName As String, Install As Boolean) As AddIn
            If Not IO.File.Exists(FileName) Then Throw New IO.FileNotFoundException("Word can't find the add-in.", FileName)
            Dim entry As New AddIn(Me, FileName) With {.Installed = Install}
            Items.Add(entry)
            Return entry
        End Function
    End Class

    Public Class AddIn
        Private ReadOnly List As AddIns

        Friend Sub New(owner As AddIns, FileName As String)
            List = owner
            Dim cut As Integer = FileName.LastIndexOfAny({"\"c, "/"c})
            Name = FileName.Substring(cut + 1)
            Path = FileName.Substring(0, Math.Max(cut, 0))
        End Sub

        Public ReadOnly Property Name As String
        Public ReadOnly Property Path As String
        Public Property Installed As Boolean

        Public Sub Delete()
            List.Items.Remove(Me)
        End Sub
    End Class

    ''' <summary>
    ''' Word's System object: PrivateProfileString reads and writes a key of an INI file. A missing
    ''' file, section or key reads as ""; a write creates what is missing and keeps the rest.
    ''' </summary>
    Public Class WordSystem
        Private ReadOnly Parser As New FileIniDataParser()

        Public Property PrivateProfileString(FileName As String, Section As String, Key As String) As String
            Get
                If Not IO.File.Exists(FileName) Then Return ""
                Dim keys = Parser.ReadFile(FileName)(Section)
                If keys Is Nothing OrElse keys(Key) Is Nothing Then Return ""
                Return keys(Key)
            End Get
            Set(value As String)
                Dim data = If(IO.File.Exists(FileName), Parser.ReadFile(FileName), New Model.IniData())
                data.Sections.AddSection(Section)
                data(Section)(Key) = value
                Parser.WriteFile(FileName, data)
            End Set
        End Property
    End Class

End Namespace
