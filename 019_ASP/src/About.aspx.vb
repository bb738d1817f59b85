' Builds the About page on top of the About base class. The constructor records the page's virtual
' path and, on the first construction only, the wrapped file dependencies. FrameworkInitialize
' then builds the control tree, attaches those stored dependencies and enables request validation.
' The tree sets the title and master page and registers two content templates: HeadContent holds a
' line break, and MainContent holds a clock label and a version label, each in its own paragraph.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Lantarel.C6.ReportWebService.F40

Namespace ASP
<System.Runtime.CompilerServices.CompilerGlobalScope()>
Public Class about_aspx
    Inherits Lantarel.C6.ReportWebService.F40.About
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Shared by every instance, so the dependency array below is built only by the first page
    ''' constructed.
    ''' </summary>
    Private Shared __initialized As Boolean

    Private Shared __fileDependencies As Object

    <DebuggerNonUserCode()>
    Public Sub New()
        Me.AppRelativeVirtualPath = "~/About.aspx"
        If Not __initialized Then
            ' Upper bound 1 gives a two-element array, one entry for the page and one for its
            ' master.
            Dim dependencies(1) As String
            dependencies(0) = "~/About.aspx"
            dependencies(1) = "~/Site.Master"
            __fileDependencies = Me.GetWrappedFileDependencies(dependencies)
            __initialized = True
        End If
        ' ScriptTimeout is in seconds, so 30000000 allows roughly 347 days (30000000 / 86400)
        ' before a request is timed out.
        Me.Server.ScriptTimeout = 30000000
    End Sub

    Protected ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(Me.Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property

    ''' <summary>
    ''' False means handlers are not wired up by method name, so base-class events must be attached
    ''' explicitly.
    ''' </summary>
    Protected Overrides ReadOnly Property SupportAutoEvents() As Boolean
        Get
            Return False
        End Get
    End Property

    Protected ReadOnly Property ApplicationInstance() As _global_asax
        Get
            Return CType(Me.Context.ApplicationInstance, _global_asax)
        End Get
    End Property

    <DebuggerNonUserCode()>
    Private Sub __BuildControlHeaderContent(ByVal __ctrl As Control)
        Dim parser As IParserAccessor = __ctrl
        parser.AddParsedSubObject(New LiteralControl(vbCrLf))
    End Sub

    <DebuggerNonUserCode()>
    Private Function __BuildControlServerClockLabel() As Label
        Dim label As New Label()
        ' Stores the instance in ServerClockLabel before configuring it, so that member and the
        ' tree refer to the same control.
        ServerClockLabel = label
        label.TemplateControl = Me
        label.ApplyStyleSheetSkin(Me)
        label.ID = "ServerClockLabel"
        label.Text = "0000/00/00 00:00:00"
        Return label
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControlVersionLabel() As Label
        Dim label As New Label()
        VersionLabel = label
        label.TemplateControl = Me
        label.ApplyStyleSheetSkin(Me)
        label.ID = "VersionLabel"
        label.Text = "(version x.x.x.x)"
        Return label
    End Function

    <DebuggerNonUserCode()>
    Private Sub __BuildControlBodyContent(ByVal __ctrl As Control)
        Dim clockLabel As Label
        Dim versionLbl As Label
        Dim parser As IParserAccessor = __ctrl
        ' The order of these AddParsedSubObject calls is the render order: first paragraph with
        ' clock, second with version.
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    <p>" & vbCrLf & "        "))
        clockLabel = __BuildControlServerClockLabel()
        parser.AddParsedSubObject(clockLabel)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    </p>" & vbCrLf & "    <p>" & vbCrLf & "        "))
        versionLbl = __BuildControlVersionLabel()
        parser.AddParsedSubObject(versionLbl)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    </p>" & vbCrLf))
    End Sub

    <DebuggerNonUserCode()>
    Private Sub __BuildControlTree(ByVal __ctrl As about_aspx)
        __ctrl.Title = "CeDAR Web Report Service"
        __ctrl.MasterPageFile = "~/Site.Master"
        Me.InitializeCulture()
        ' The template names must match ContentPlaceHolder IDs in Site.Master, or the content has
        ' nowhere to render.
        Me.AddContentTemplate("HeadContent", New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf __BuildControlHeaderContent)))
        Me.AddContentTemplate("MainContent", New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf __BuildControlBodyContent)))
        Dim parser As IParserAccessor = __ctrl
        parser.AddParsedSubObject(New LiteralControl(vbCrLf))
        parser.AddParsedSubObject(New LiteralControl(vbCrLf))
    End Sub

    <DebuggerNonUserCode()>
    Protected Overrides Sub FrameworkInitialize()
        MyBase.FrameworkInitialize()
        __BuildControlTree(Me)
        ' Uses the shared array from the constructor, so edits to About.aspx or Site.Master
        ' invalidate this page.
        Me.AddWrappedFileDependencies(__fileDependencies)
        ' Makes the request collections be checked for potentially dangerous input when they are
        ' read.
        Me.Request.ValidateInput()
    End Sub

    <DebuggerNonUserCode()>
    Public Overrides Function GetTypeHashCode() As Integer
        Return -1939160892
    End Function

    <DebuggerNonUserCode()>
    Public Overrides Sub ProcessRequest(ByVal context As System.Web.HttpContext)
        MyBase.ProcessRequest(context)
    End Sub

End Class
End Namespace
