Namespace My.Resources

    ''' <summary>
    ''' The strings of Resources.resx, looked up for the thread's UI culture.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("LDT.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property Collection_Default() As String
            Get
                Return ResourceManager.GetString("Collection_Default")
            End Get
        End Property

        Friend ReadOnly Property Collection_Elegant() As String
            Get
                Return ResourceManager.GetString("Collection_Elegant")
            End Get
        End Property

        Friend ReadOnly Property Collection_Modern() As String
            Get
                Return ResourceManager.GetString("Collection_Modern")
            End Get
        End Property

        Friend ReadOnly Property Collection_Narrow() As String
            Get
                Return ResourceManager.GetString("Collection_Narrow")
            End Get
        End Property

        Friend ReadOnly Property Collection_Office365Colors() As String
            Get
                Return ResourceManager.GetString("Collection_Office365Colors")
            End Get
        End Property

        Friend ReadOnly Property Collection_Office365Cyan() As String
            Get
                Return ResourceManager.GetString("Collection_Office365Cyan")
            End Get
        End Property

        Friend ReadOnly Property Collection_Office365Grey() As String
            Get
                Return ResourceManager.GetString("Collection_Office365Grey")
            End Get
        End Property

        Friend ReadOnly Property Collection_Office365LtBlue() As String
            Get
                Return ResourceManager.GetString("Collection_Office365LtBlue")
            End Get
        End Property

        Friend ReadOnly Property Collection_Office365Mono() As String
            Get
                Return ResourceManager.GetString("Collection_Office365Mono")
            End Get
        End Property

        Friend ReadOnly Property Collection_Office365Refer() As String
            Get
                Return ResourceManager.GetString("Collection_Office365Refer")
            End Get
        End Property

        Friend ReadOnly Property Collection_ID() As String
            Get
                Return ResourceManager.GetString("Collection_ID")
            End Get
        End Property

        Friend ReadOnly Property Collection_Writers() As String
            Get
                Return ResourceManager.GetString("Collection_Writers")
            End Get
        End Property

        Friend ReadOnly Property cMsg_Old() As String
            Get
                Return ResourceManager.GetString("cMsg_Old")
            End Get
        End Property

        Friend ReadOnly Property cMsg_Copy() As String
            Get
                Return ResourceManager.GetString("cMsg_Copy")
            End Get
        End Property

    End Module

End Namespace
