Namespace My

    ''' <summary>
    ''' My.Computer, with FileSystem answered by the stand-in in stubs/, so that the folder names the
    ''' add-in cuts after the last "\" are found under Mono too.
    ''' </summary>
    Partial Friend Class MyComputer

        Private ReadOnly FileSystemStandIn As New Global.Stubs.FileSystemProxy()

        Public Shadows ReadOnly Property FileSystem As Global.Stubs.FileSystemProxy
            Get
                Return FileSystemStandIn
            End Get
        End Property

    End Class

End Namespace
