' Stand-in for the Visual Studio Tools for Office runtime (Microsoft.Office.Tools and its Word and
' Runtime parts), which can't be had here: only what the add-in's generated code calls, and
' RunStartup and RunShutdown, through which a host runs an add-in's lifecycle as Word's runtime does.

Namespace Microsoft.VisualStudio.Tools.Applications.Runtime

    <AttributeUsage(AttributeTargets.Class)>
    Public NotInheritable Class StartupObjectAttribute
        Inherits Attribute

        Public Sub New(index As Integer)
        End Sub
    End Class

End Namespace

Namespace Microsoft.Office.Tools

    ''' <summary>
    ''' The runtime's store of a document's cached data. An add-in has none, so its DataHost is
    ''' Nothing.
    ''' </summary>
    Public Interface ICachedDataHost
        ReadOnly Property IsCacheInitialized As Boolean
        Sub FillCachedData(hostItem As Object)
        Sub StartCaching(hostItem As Object, memberName As String)
        Sub StopCaching(hostItem As Object, memberName As String)
        Function IsCached(hostItem As Object, memberName As String) As Boolean
        Function NeedsFill(hostItem As Object, memberName As String) As Boolean
    End Interface

    Public MustInherit Class AddInBase
        Private ReadOnly Services As IServiceProvider

        Public Event Startup As EventHandler
        Public Event Shutdown As EventHandler

        Protected Sub New(factory As Word.ApplicationFactory, serviceProvider As IServiceProvider, primaryCookie As String, identifier As String)
            Services = serviceProvider
        End Sub

        Protected ReadOnly Property DataHost As ICachedDataHost

        ''' <summary>
        ''' Answers the host's object of the given type, such as Word's Application.
        ''' </summary>
        Protected Function GetHostItem(Of T)(type As Type, primaryCookie As String) As T
            Return CType(Services.GetService(type), T)
        End Function

        Protected Overridable Sub Initialize()
        End Sub

        Protected Overridable Sub InitializeDataBindings()
        End Sub

        Protected Overridable Sub FinishInitialization()
        End Sub

        Protected Sub OnStartup()
            RaiseEvent Startup(Me, EventArgs.Empty)
        End Sub

        Protected Overridable Sub OnShutdown()
            RaiseEvent Shutdown(Me, EventArgs.Empty)
        End Sub

        Public Sub BeginInit()
        End Sub

        Public Sub EndInit()
        End Sub

        ''' <summary>
        ''' Starts the add-in as Word's runtime does when Word loads it.
        ''' </summary>
        Public Sub RunStartup()
            Initialize()
            InitializeDataBindings()
            FinishInitialization()
        End Sub

        ''' <summary>
        ''' Shuts the add-in down as Word's runtime does when Word closes.
        ''' </summary>
        Public Sub RunShutdown()
            OnShutdown()
        End Sub
    End Class

    ''' <summary>
    ''' What the add-in's task pane and smart tag collections share: initialization and Dispose.
    ''' </summary>
    Public MustInherit Class HostCollection
        Inherits ComponentModel.Component

        Public Sub BeginInit()
        End Sub

        Public Sub EndInit()
        End Sub
    End Class

    Public Class CustomTaskPaneCollection
        Inherits HostCollection
    End Class

    Public Class SmartTagCollection
        Inherits HostCollection
    End Class

End Namespace

Namespace Microsoft.Office.Tools.Word

    Public Class ApplicationFactory
        Public Function CreateCustomTaskPaneCollection(serviceProvider As Object, hostItemProvider As Object, primaryCookie As String, identifier As String, containerComponent As Object) As CustomTaskPaneCollection
            Return New CustomTaskPaneCollection()
        End Function

        Public Function CreateSmartTagCollection(serviceProvider As Object, hostItemProvider As Object, primaryCookie As String, identifier As String, containerComponent As Object) As SmartTagCollection
            Return New SmartTagCollection()
        End Function
    End Class

End Namespace
