Option Strict On
Option Explicit On

Imports System.Web.Profile
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls

Namespace ASP
<Global.System.Runtime.CompilerServices.CompilerGlobalScope()>
Public Class site_master
    Inherits Global.Lantarel.C6.ReportWebService.F40.Site

    Private __Template_HeadContent As Global.System.Web.UI.ITemplate
    Private __Template_MainContent As Global.System.Web.UI.ITemplate
    Private Shared __initialized As Boolean
    Private Shared __stringResource As Object

    <DebuggerNonUserCode()>
    Public Sub New()
        Me.AppRelativeVirtualPath = "~/Site.Master"
        If Not __initialized Then
            __stringResource = Me.ReadStringResource()
            __initialized = True
        End If
        Me.ContentPlaceHolders.Add("headcontent")
        Me.ContentPlaceHolders.Add("maincontent")
    End Sub

    Protected ReadOnly Property Profile As DefaultProfile
        Get
            Return CType(Me.Context.Profile, DefaultProfile)
        End Get
    End Property

    Protected Overrides ReadOnly Property SupportAutoEvents As Boolean
        Get
            Return False
        End Get
    End Property

    Protected ReadOnly Property ApplicationInstance As _global_asax
        Get
            Return CType(Me.Context.ApplicationInstance, _global_asax)
        End Get
    End Property

    '''<summary>
    '''Template_HeadContent property.
    '''</summary>
    '''<remarks>
    '''Auto-generated property.
    '''</remarks>
    <TemplateContainer(GetType(Global.Lantarel.C6.ReportWebService.F40.Site))>
    <TemplateInstance(TemplateInstance.Single)>
    Public Overridable Property Template_HeadContent As Global.System.Web.UI.ITemplate
        Get
            Return __Template_HeadContent
        End Get
        Set(value As Global.System.Web.UI.ITemplate)
            __Template_HeadContent = value
        End Set
    End Property

    '''<summary>
    '''Template_MainContent property.
    '''</summary>
    '''<remarks>
    '''Auto-generated property.
    '''</remarks>
    <TemplateContainer(GetType(Global.Lantarel.C6.ReportWebService.F40.Site))>
    <TemplateInstance(TemplateInstance.Single)>
    Public Overridable Property Template_MainContent As Global.System.Web.UI.ITemplate
        Get
            Return __Template_MainContent
        End Get
        Set(value As Global.System.Web.UI.ITemplate)
            __Template_MainContent = value
        End Set
    End Property

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control3() As HtmlTitle
        Dim title As New HtmlTitle()
        Return title
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control4() As HtmlLink
        Dim link As New HtmlLink()
        link.Href = "~/Styles/Site.css"
        CType(link, IAttributeAccessor).SetAttribute("rel", "stylesheet")
        CType(link, IAttributeAccessor).SetAttribute("type", "text/css")
        Return link
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControlHeadContent() As ContentPlaceHolder
        Dim placeHolder As New ContentPlaceHolder()
        HeadContent = placeHolder
        placeHolder.ID = "HeadContent"
        If Me.ContentTemplates IsNot Nothing Then
            __Template_HeadContent = DirectCast(Me.ContentTemplates("HeadContent"), ITemplate)
        End If
        If __Template_HeadContent IsNot Nothing Then
            Me.InstantiateInContentPlaceHolder(placeHolder, __Template_HeadContent)
        Else
            Dim parser As IParserAccessor = placeHolder
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
        End If
        Return placeHolder
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control2() As HtmlHead
        Dim head As New HtmlHead("head")
        Dim title As HtmlTitle = __BuildControl__control3()
        Dim link As HtmlLink
        Dim placeHolder As ContentPlaceHolder
        Dim parser As IParserAccessor = head
        parser.AddParsedSubObject(title)
        link = __BuildControl__control4()
        parser.AddParsedSubObject(link)
        placeHolder = __BuildControlHeadContent()
        parser.AddParsedSubObject(placeHolder)
        Return head
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control7() As MenuItem
        Dim item As New MenuItem()
        item.NavigateUrl = "~/Default.aspx"
        item.Text = "Home"
        Return item
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control8() As MenuItem
        Dim item As New MenuItem()
        item.NavigateUrl = "~/UrlFormat.aspx"
        item.Text = "Documentation"
        Return item
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control9() As MenuItem
        Dim item As New MenuItem()
        item.NavigateUrl = "~/About.aspx"
        item.Text = "About"
        Return item
    End Function

    <DebuggerNonUserCode()>
    Private Sub __BuildControl__control6(__ctrl As MenuItemCollection)
        Dim homeItem As MenuItem = __BuildControl__control7()
        __ctrl.Add(homeItem)
        Dim documentationItem As MenuItem = __BuildControl__control8()
        __ctrl.Add(documentationItem)
        Dim aboutItem As MenuItem = __BuildControl__control9()
        __ctrl.Add(aboutItem)
    End Sub

    <DebuggerNonUserCode()>
    Private Function __BuildControlNavigationMenu() As Menu
        Dim menu As New Menu()
        NavigationMenu = menu
        menu.ApplyStyleSheetSkin(Me.Page)
        menu.ID = "NavigationMenu"
        menu.CssClass = "menu"
        menu.EnableViewState = False
        menu.IncludeStyleBlock = False
        menu.Orientation = Orientation.Horizontal
        __BuildControl__control6(menu.Items)
        Return menu
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControlMainContent() As ContentPlaceHolder
        Dim placeHolder As New ContentPlaceHolder()
        MainContent = placeHolder
        placeHolder.ID = "MainContent"
        If Me.ContentTemplates IsNot Nothing Then
            __Template_MainContent = DirectCast(Me.ContentTemplates("MainContent"), ITemplate)
        End If
        If __Template_MainContent IsNot Nothing Then
            Me.InstantiateInContentPlaceHolder(placeHolder, __Template_MainContent)
        End If
        Return placeHolder
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control5() As HtmlForm
        Dim form As New HtmlForm()
        Dim menu As Menu
        Dim placeHolder As ContentPlaceHolder
        Dim parser As IParserAccessor = form
        parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(0, 262, True))
        menu = __BuildControlNavigationMenu()
        parser.AddParsedSubObject(menu)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "            </div>" & vbCrLf & "        </div>" & vbCrLf & "        <div class=""main"">" & vbCrLf & "            "))
        placeHolder = __BuildControlMainContent()
        parser.AddParsedSubObject(placeHolder)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        </div>" & vbCrLf & "        <div class=""clear"">" & vbCrLf & "        </div>" & vbCrLf & "    </div>" & vbCrLf & "    <div class=""footer"">" & vbCrLf & "        " & vbCrLf & "    </div>" & vbCrLf & "    "))
        Return form
    End Function

    <DebuggerNonUserCode()>
    Private Sub __BuildControlTree(__ctrl As site_master)
        Dim head As HtmlHead
        Dim form As HtmlForm
        Dim parser As IParserAccessor = __ctrl
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf & "<!DOCTYPE html PUBLIC ""-//W3C//DTD XHTML 1.0 Strict//EN"" ""http://www.w3.org/TR/xhtml1/DTD/xhtml1-strict.dtd"">" & vbCrLf & "<html xmlns=""http://www.w3.org/1999/xhtml"" xml:lang=""en"">" & vbCrLf))
        head = __BuildControl__control2()
        parser.AddParsedSubObject(head)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "<body>" & vbCrLf & "    "))
        form = __BuildControl__control5()
        parser.AddParsedSubObject(form)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "</body>" & vbCrLf & "</html>" & vbCrLf))
    End Sub

    <DebuggerNonUserCode()>
    Protected Overrides Sub FrameworkInitialize()
        MyBase.FrameworkInitialize()
        Me.SetStringResourcePointer(__stringResource, 0)
        __BuildControlTree(Me)
    End Sub
End Class
End Namespace
