' Stand-in for the VSTO runtime (Microsoft.Office.Tools and
' Microsoft.VisualStudio.Tools.Applications.Runtime): the add-in base class with the lifecycle
' the runtime drives, and the factory that hands out the ribbon factory and the task panes.
Imports Microsoft.Office.Core

Namespace Microsoft.VisualStudio.Tools.Applications.Runtime
    <AttributeUsage(AttributeTargets.Class)>
    Public NotInheritable Class StartupObjectAttribute
        Inherits Attribute
        Public ReadOnly Property Index As Integer
        Public Sub New(index As Integer)
            Me.Index = index
        End Sub
    End Class
End Namespace

Namespace Microsoft.Office.Tools

    Public Class Factory
        Private ReadOnly _ribbonFactory As New Ribbon.RibbonFactory
        Public Function GetRibbonFactory() As Ribbon.RibbonFactory
            Return _ribbonFactory
        End Function
        Public Function CreateCustomTaskPaneCollection(host As Object, primaryCookie As String, dataHostName As String, name As String, owner As Object) As CustomTaskPaneCollection
            Return New CustomTaskPaneCollection
        End Function
    End Class

    ''' <summary>The add-in's task panes; this add-in has none.</summary>
    Public Class CustomTaskPaneCollection
        Implements IDisposable
        Public Sub BeginInit()
        End Sub
        Public Sub EndInit()
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    ''' <summary>The document's cached-data store; a PowerPoint add-in is given none.</summary>
    Public Interface ICachedDataHost
        ReadOnly Property IsCacheInitialized As Boolean
        Sub FillCachedData(hostItem As Object)
        Sub StartCaching(hostItem As Object, memberName As String)
        Sub StopCaching(hostItem As Object, memberName As String)
        Function IsCached(hostItem As Object, memberName As String) As Boolean
        Function NeedsFill(hostItem As Object, memberName As String) As Boolean
    End Interface

    ''' <summary>
    ''' The add-in's base. The runtime constructs the add-in, then Start runs Initialize,
    ''' InitializeDataBindings, CreateRibbonExtensibilityObject and FinishInitialization (whose
    ''' OnStartup raises Startup); Shutdown runs OnShutdown, which raises Shutdown.
    ''' </summary>
    Public MustInherit Class AddInBase
        Private ReadOnly _serviceProvider As IServiceProvider

        Public Event Startup As EventHandler
        Public Event Shutdown As EventHandler

        Protected Sub New(factory As Factory, serviceProvider As IServiceProvider, primaryCookie As String, identifier As String)
            _serviceProvider = serviceProvider
        End Sub

        Protected ReadOnly Property DataHost As ICachedDataHost

        Protected Function GetHostItem(Of T)(type As Type, name As String) As T
            Return CType(_serviceProvider.GetService(type), T)
        End Function

        Protected Overridable Sub Initialize()
        End Sub

        Protected Overridable Sub InitializeDataBindings()
        End Sub

        Protected Overridable Function CreateRibbonExtensibilityObject() As IRibbonExtensibility
            Return Nothing
        End Function

        Protected Overridable Sub FinishInitialization()
        End Sub

        Protected Overridable Sub OnStartup()
            RaiseEvent Startup(Me, EventArgs.Empty)
        End Sub

        Protected Overridable Sub OnShutdown()
            RaiseEvent Shutdown(Me, EventArgs.Empty)
        End Sub

        Protected Sub BeginInit()
        End Sub

        Protected Sub EndInit()
        End Sub

        ''' <summary>What the runtime does when the host loads the add-in; gives the host its ribbon.</summary>
        Public Function Start() As IRibbonExtensibility
            Initialize()
            InitializeDataBindings()
            Dim ribbon As IRibbonExtensibility = CreateRibbonExtensibilityObject()
            FinishInitialization()
            Return ribbon
        End Function

        ''' <summary>What the runtime does when the host unloads the add-in.</summary>
        Public Sub [Stop]()
            OnShutdown()
        End Sub
    End Class

End Namespace
