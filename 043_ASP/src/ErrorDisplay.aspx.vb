' Builds the control tree for an error page that shows a fixed message followed by two labels. The
' constructor computes the page's file dependencies once and keeps them in shared fields, and
' FrameworkInitialize attaches them to every instance after building the tree. The tree sets the
' title and master page and registers two content templates. The body template assigns its labels
' to the inherited ErrorMessageLabel and RequestDescriptionLabel fields, so base-class code can
' set their text.
Imports System.Web.UI.WebControls

Namespace ASP
<System.Runtime.CompilerServices.CompilerGlobalScope()> _
Partial Public Class errordisplay_aspx
    Inherits Global.Lantarel.C6.ReportWebService.F40.ErrorDisplay
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Shared by all instances; the first constructor sets it so later constructions reuse the
    ''' stored dependencies.
    ''' </summary>
    Private Shared __initialized As Boolean

    ''' <summary>
    ''' Holds the wrapped dependencies on this page and its master file, which FrameworkInitialize
    ''' reads for each instance.
    ''' </summary>
    Private Shared __fileDependencies As Object

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New()
        Me.AppRelativeVirtualPath = "~/ErrorDisplay.aspx"
        If Not errordisplay_aspx.__initialized Then
            Dim dependencies() As String = New String(1) {}
            dependencies(0) = "~/ErrorDisplay.aspx"
            dependencies(1) = "~/Site.Master"
            errordisplay_aspx.__fileDependencies = Me.GetWrappedFileDependencies(dependencies)
            errordisplay_aspx.__initialized = True
        End If
        ' Runs on every construction, raising the request's script timeout (in seconds) to a very
        ' large value.
        Me.Server.ScriptTimeout = 30000000
    End Sub

    ''' <summary>
    ''' Returning False stops the framework from wiring handlers by method name, so any page event
    ''' handlers must be attached explicitly.
    ''' </summary>
    Protected Overrides ReadOnly Property SupportAutoEvents() As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' CType throws if the running application object is not a _global_asax.
    ''' </summary>
    Protected ReadOnly Property ApplicationInstance() As _global_asax
        Get
            Return CType(Me.Context.ApplicationInstance, _global_asax)
        End Get
    End Property

    <System.Diagnostics.DebuggerNonUserCode()> _
    Private Sub __BuildControlHeaderContent(ByVal __ctrl As System.Web.UI.Control)
        Dim parser As System.Web.UI.IParserAccessor = CType(__ctrl, System.Web.UI.IParserAccessor)
        parser.AddParsedSubObject(New System.Web.UI.LiteralControl(vbCrLf))
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Private Function __BuildControlErrorMessageLabel() As Global.System.Web.UI.WebControls.Label
        Dim label As Global.System.Web.UI.WebControls.Label = New Global.System.Web.UI.WebControls.Label()
        ' Stored in the inherited field before being returned, so that field and the tree hold the
        ' same control; "ErrorMessage" shows unless other code replaces the text.
        Me.ErrorMessageLabel = label
        label.TemplateControl = Me
        label.ApplyStyleSheetSkin(Me)
        label.ID = "ErrorMessageLabel"
        label.Text = "ErrorMessage"
        Return label
    End Function

    <System.Diagnostics.DebuggerNonUserCode()> _
    Private Function __BuildControlRequestDescriptionLabel() As Global.System.Web.UI.WebControls.Label
        Dim label As Global.System.Web.UI.WebControls.Label = New Global.System.Web.UI.WebControls.Label()
        ' Same pattern as the error label: the inherited field gets the control before it joins
        ' the tree.
        Me.RequestDescriptionLabel = label
        label.TemplateControl = Me
        label.ApplyStyleSheetSkin(Me)
        label.ID = "RequestDescriptionLabel"
        label.Text = "RequestDescription"
        Return label
    End Function

    <System.Diagnostics.DebuggerNonUserCode()> _
    Private Sub __BuildControlBodyContent(ByVal __ctrl As System.Web.UI.Control)
        Dim errorLabel As Global.System.Web.UI.WebControls.Label
        Dim descriptionLabel As Global.System.Web.UI.WebControls.Label
        Dim parser As System.Web.UI.IParserAccessor = CType(__ctrl, System.Web.UI.IParserAccessor)
        ' The literal markup interleaves with the two labels to give three paragraphs: the fixed
        ' message, the error text, then the request description.
        parser.AddParsedSubObject(New System.Web.UI.LiteralControl(vbCrLf & "    <p>" & vbCrLf & "   There was an error processing the request." & vbCrLf & "</p>" & vbCrLf & "<p>" & vbCrLf & "    "))
        errorLabel = Me.__BuildControlErrorMessageLabel()
        parser.AddParsedSubObject(errorLabel)
        parser.AddParsedSubObject(New System.Web.UI.LiteralControl(vbCrLf & "</p>" & vbCrLf & "<p>" & vbCrLf & "    "))
        descriptionLabel = Me.__BuildControlRequestDescriptionLabel()
        parser.AddParsedSubObject(descriptionLabel)
        parser.AddParsedSubObject(New System.Web.UI.LiteralControl(vbCrLf & "</p>" & vbCrLf))
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Private Sub __BuildControlTree(ByVal __ctrl As errordisplay_aspx)
        ' Title and master page are set before the content templates are registered.
        __ctrl.Title = "Error Page - CeDAR Web Report Service"
        __ctrl.MasterPageFile = "~/Site.Master"
        Me.InitializeCulture()
        ' The keys must match ContentPlaceHolder IDs in the master page, or page construction
        ' fails.
        Me.AddContentTemplate("HeadContent", New System.Web.UI.CompiledTemplateBuilder(New System.Web.UI.BuildTemplateMethod(AddressOf Me.__BuildControlHeaderContent)))
        Me.AddContentTemplate("MainContent", New System.Web.UI.CompiledTemplateBuilder(New System.Web.UI.BuildTemplateMethod(AddressOf Me.__BuildControlBodyContent)))
        Dim parser As System.Web.UI.IParserAccessor = CType(__ctrl, System.Web.UI.IParserAccessor)
        parser.AddParsedSubObject(New System.Web.UI.LiteralControl(vbCrLf))
        parser.AddParsedSubObject(New System.Web.UI.LiteralControl(vbCrLf))
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub FrameworkInitialize()
        MyBase.FrameworkInitialize()
        Me.__BuildControlTree(Me)
        ' Uses the set stored by the constructor, so a change to either file invalidates this
        ' page.
        Me.AddWrappedFileDependencies(errordisplay_aspx.__fileDependencies)
        ' Enables request validation, so potentially dangerous form or query values throw when
        ' first read.
        Me.Request.ValidateInput()
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Overrides Function GetTypeHashCode() As Integer
        Return -1939160892
    End Function

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Overrides Sub ProcessRequest(ByVal context As System.Web.HttpContext)
        ' Passes straight to the base implementation.
        MyBase.ProcessRequest(context)
    End Sub

End Class
End Namespace
