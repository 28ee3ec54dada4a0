' Stand-in for the VSTO runtime that loads an Outlook add-in:
' Microsoft.VisualStudio.Tools.Applications.Runtime (the loader's interfaces and the attribute that
' marks the add-in's start class) and Microsoft.Office.Tools.Outlook.Application, the base class of
' that start class, over the Outlook Application that the host hands it. Called members only.

Namespace Microsoft.VisualStudio.Tools.Applications.Runtime

    ''' <summary>Marks the class the loader creates with New(IRuntimeServiceProvider).</summary>
    <AttributeUsage(AttributeTargets.Class)>
    Public NotInheritable Class StartupObjectAttribute
        Inherits Attribute

        Public Sub New(ByVal index As Integer)
        End Sub
    End Class

    ''' <summary>The loader's calls, in this order: Initialize, InitializeDataBindings, FinishInitialization; OnShutdown at close.</summary>
    Public Interface IStartup
        Sub Initialize()
        Sub InitializeDataBindings()
        Sub FinishInitialization()
        Sub OnShutdown()
    End Interface

    Public Interface IRuntimeServiceProvider
        Function GetService(ByVal serviceType As Type) As Object
    End Interface

    ''' <summary>Gives the host's object (here Outlook's Application) for a host item.</summary>
    Public Interface IHostItemProvider
        Function GetHostObject(ByVal primaryType As Type, ByVal primaryCookie As String) As Object
    End Interface

    Public Interface ICachedDataProvider
        ReadOnly Property IsCacheInitialized As Boolean
        Sub FillCachedData(ByVal hostItem As Object)
        Sub StartCaching(ByVal hostItem As Object, ByVal memberName As String)
        Sub StopCaching(ByVal hostItem As Object, ByVal memberName As String)
        Function IsCached(ByVal hostItem As Object, ByVal memberName As String) As Boolean
        Function NeedsFill(ByVal hostItem As Object, ByVal memberName As String) As Boolean
    End Interface

End Namespace

Namespace Microsoft.Office.Tools.Outlook

    ''' <summary>
    ''' The add-in's host item: Outlook's Application, asked from the host item provider under the
    ''' primary cookie. OnStartup raises Startup and OnShutdown raises Shutdown.
    ''' </summary>
    Public Class Application
        Private ReadOnly _Application As Microsoft.Office.Interop.Outlook.Application
        Public Event Startup As EventHandler
        Public Event Shutdown As EventHandler

        Public Sub New(ByVal hostItemProvider As Microsoft.VisualStudio.Tools.Applications.Runtime.IHostItemProvider, ByVal runtimeCallback As Microsoft.VisualStudio.Tools.Applications.Runtime.IRuntimeServiceProvider, ByVal primaryCookie As String, ByVal container As Object, ByVal identifier As String)
            _Application = CType(hostItemProvider.GetHostObject(GetType(Microsoft.Office.Interop.Outlook.Application), primaryCookie), Microsoft.Office.Interop.Outlook.Application)
        End Sub

        Protected Overridable Sub OnStartup()
            RaiseEvent Startup(Me, EventArgs.Empty)
        End Sub

        Public Overridable Sub OnShutdown()
            RaiseEvent Shutdown(Me, EventArgs.Empty)
        End Sub

        ''' <summary>Begin/EndInit bracket the add-in's set-up; the stand-in host item has nothing to hold back.</summary>
        Public Sub BeginInit()
        End Sub

        Public Sub EndInit()
        End Sub

        Public ReadOnly Property ActiveExplorer() As Microsoft.Office.Interop.Outlook.Explorer
            Get
                Return _Application.ActiveExplorer
            End Get
        End Property

        Public ReadOnly Property Inspectors() As Microsoft.Office.Interop.Outlook.Inspectors
            Get
                Return _Application.Inspectors
            End Get
        End Property

        Public Function GetNamespace(ByVal Type As String) As Microsoft.Office.Interop.Outlook.NameSpace
            Return _Application.GetNamespace(Type)
        End Function
    End Class

End Namespace
