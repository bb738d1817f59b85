Option Strict On
Option Explicit On


Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Lantarel.BreezeGHG.UI.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property add2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("add2", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property bullet_square_blue() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bullet_square_blue", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property bullet_square_green() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bullet_square_green", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property bullet_square_red() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bullet_square_red", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property bullet_square_yellow() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bullet_square_yellow", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property media_play_green() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("media_play_green", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to &lt;div id=&quot;divGlobalChangeNoticeR&quot;&gt;&lt;b&gt;&lt;h3&gt;GHG Reporting Program Global Change Notice: For Reporting Year 2012&lt;/h3&gt;&lt;/b&gt;
        '''&lt;p&gt;EPA issued a global change to Subpart W of the Greenhouse Gas Reporting Program titled &lt;a href=&quot;http://edocket.access.gpo.gov/2012/pdf/2012-2780.pdf&quot;&gt;&quot;Greenhouse Gas Reporting Program: Amendments for the Electricity Generation Sector&quot; (77 FR 9304, 02/16/2012)&lt;/a&gt;. The change includes an increase in missing data thresholds from 5% to 10% throughout Subpart W, revisions to specific missing data procedures, delay in the due date f [rest of string was truncated]&quot;;.
        '''</summary>
        Friend ReadOnly Property ReportingYear2012NoticeHTML() As String
            Get
                Return ResourceManager.GetString("ReportingYear2012NoticeHTML", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to &lt;div id=&quot;divGlobalChangeNoticeR&quot;&gt;&lt;b&gt;&lt;h3&gt;GHG Reporting Program Global Change Notice: For Reporting Year 2013&lt;/h3&gt;&lt;/b&gt;
        '''&lt;p&gt;EPA issued a global change to Subpart W of the Greenhouse Gas Reporting Program titled &lt;a href=&quot;http://edocket.access.gpo.gov/2012/pdf/2012-2780.pdf&quot;&gt;&quot;Greenhouse Gas Reporting Program: Amendments for the Electricity Generation Sector&quot; (77 FR 9304, 02/16/2012)&lt;/a&gt;. The change includes an increase in missing data thresholds from 5% to 10% throughout Subpart W and revisions to specific missing data procedures. &lt;p&gt;O [rest of string was truncated]&quot;;.
        '''</summary>
        Friend ReadOnly Property ReportingYear2013NoticeHTML() As String
            Get
                Return ResourceManager.GetString("ReportingYear2013NoticeHTML", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to &lt;table border=&quot;0&quot; cellpadding=&quot;3&quot; cellspacing=&quot;0&quot; class=&quot;ReportTable&quot;&gt;
        '''&lt;tbody&gt;&lt;tr&gt;
        '''&lt;td colspan=&quot;3&quot; class=&quot;ReportHeaderH3&quot;&gt;Summary Report&lt;/td&gt;
        '''&lt;/tr&gt;
        '''&lt;tr&gt;
        '''&lt;td colspan=&quot;3&quot;&gt;Subpart DD:&lt;br /&gt;&quot;Total GHG&quot; (CO&lt;sub&gt;2&lt;/sub&gt;, N&lt;sub&gt;2&lt;/sub&gt;O, and CH&lt;sub&gt;4&lt;/sub&gt;) Emissions in Metric Tons and University Mobile Fuel Combustion Emissions (assuming the required scope if known)&lt;br /&gt;&lt;/td&gt;
        '''&lt;/tr&gt;
        '''&lt;tr&gt;
        '''&lt;td class=&quot;ReportHeaderH4&quot; colspan=&quot;3&quot;&gt;Combustion CO&lt;sub&gt;2&lt;/sub&gt; Emissions: &lt;/td&gt;
        '''&lt;/tr&gt;
        '''&lt;tr&gt;
        '''&lt;td style=&quot;p [rest of string was truncated]&quot;;.
        '''</summary>
        Friend ReadOnly Property SubpartDDSummaryHTML() As String
            Get
                Return ResourceManager.GetString("SubpartDDSummaryHTML", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to &lt;div id=&quot;divReportParms&quot;&gt;&lt;table border=&quot;0&quot; cellpadding=&quot;3&quot; cellspacing=&quot;0&quot; class=&quot;ReportTable&quot;&gt;
        '''&lt;tbody&gt;&lt;tr&gt;
        '''&lt;td colspan=&quot;3&quot; class=&quot;ReportHeaderH3&quot;&gt;Unit Level Detailed Report&lt;/td&gt;
        '''&lt;/tr&gt;
        '''&lt;tr&gt;
        '''&lt;td colspan=&quot;3&quot;&gt;[Title]&lt;/td&gt;
        '''&lt;/tr&gt;
        '''&lt;tr&gt;
        '''&lt;td style=&quot;padding-bottom: 15px;&quot; colspan=&quot;3&quot;&gt;[Subtitle]&lt;/td&gt;
        '''&lt;/tr&gt;
        '''&lt;tr&gt;
        '''&lt;td colspan=&quot;3&quot;&gt;&lt;div id=&quot;divReportAnchors&quot;&gt;[Jump Links]&lt;/div&gt;&lt;td&gt;
        '''&lt;/tr&gt;
        '''&lt;/tbody&gt;&lt;/table&gt;&lt;/div&gt;.
        '''</summary>
        Friend ReadOnly Property TableA1HTML() As String
            Get
                Return ResourceManager.GetString("TableA1HTML", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to &lt;div id=&quot;divReportParms&quot;&gt;&lt;table border=&quot;0&quot; cellpadding=&quot;3&quot; cellspacing=&quot;0&quot; class=&quot;ReportTable&quot;&gt;
        '''&lt;tbody&gt;&lt;tr&gt;
        '''&lt;td colspan=&quot;3&quot; class=&quot;ReportHeaderH3&quot;&gt;Unit Level Summary Report&lt;/td&gt;
        '''&lt;/tr&gt;
        '''&lt;tr&gt;
        '''&lt;td colspan=&quot;3&quot;&gt;[Title]&lt;/td&gt;
        '''&lt;/tr&gt;
        '''&lt;tr&gt;
        '''&lt;td style=&quot;padding-bottom: 15px;&quot; colspan=&quot;3&quot;&gt;[Subtitle]&lt;/td&gt;
        '''&lt;/tr&gt;
        '''&lt;tr&gt;
        '''&lt;td colspan=&quot;3&quot;&gt;&lt;div id=&quot;divReportAnchors&quot;&gt;[Jump Links]&lt;/div&gt;&lt;td&gt;
        '''&lt;/tr&gt;
        '''&lt;/tbody&gt;&lt;/table&gt;&lt;/div&gt;.
        '''</summary>
        Friend ReadOnly Property TableC1HTML() As String
            Get
                Return ResourceManager.GetString("TableC1HTML", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to &lt;div id=&quot;divReportParms&quot;&gt;&lt;table border=&quot;0&quot; cellpadding=&quot;3&quot; cellspacing=&quot;0&quot; class=&quot;ReportTable&quot;&gt;
        '''&lt;tbody&gt;&lt;tr&gt;
        '''&lt;td colspan=&quot;3&quot; class=&quot;ReportHeaderH3&quot;&gt;Facility Level Summary Report&lt;/td&gt;
        '''&lt;/tr&gt;
        '''&lt;tr&gt;
        '''&lt;td colspan=&quot;3&quot;&gt;&lt;div id=&quot;divReportTitle&quot;&gt;[Title]&lt;/div&gt;&lt;/td&gt;
        '''&lt;/tr&gt;
        '''&lt;tr&gt;
        '''&lt;td style=&quot;padding-bottom: 15px;&quot; colspan=&quot;3&quot;&gt;&lt;div id=&quot;divReportSubtitle&quot;&gt;[Subtitle]&lt;/div&gt;&lt;/td&gt;
        '''&lt;/tr&gt;
        '''&lt;tr&gt;
        '''&lt;td colspan=&quot;3&quot;&gt;&lt;div id=&quot;divReportAnchors&quot;&gt;[Jump Links]&lt;/div&gt;&lt;td&gt;
        '''&lt;/tr&gt;
        '''&lt;/tbody&gt;&lt;/table&gt;&lt;/div&gt;.
        '''</summary>
        Friend ReadOnly Property TableC2HTML() As String
            Get
                Return ResourceManager.GetString("TableC2HTML", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
