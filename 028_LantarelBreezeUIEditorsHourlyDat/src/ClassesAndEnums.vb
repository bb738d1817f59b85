' Holds the tag objects that the hourly data grid attaches to cells, columns and rows, plus a row
' selector that paints a number beside each data row. ColumnTag works out once, at construction,
' whether a column is editable and whether its data is constant, from its config record, PID
' rights and value set. The selector reads HourRowTag from each row's Tag to show cumulative
' operating hours, and CellTag builds a tooltip from whichever message categories are switched on.
Option Strict On

Namespace Lantarel.Breeze.UI.Editors.HourlyData
Friend Class CellTag
    Public SeriousToolTip, OnlineWarningToolTip, OfflineWarningToolTip, InfoToolTip As String
    Public IsEdited As Boolean
    ''' <summary>
    ''' Joins the enabled, non-empty messages in a fixed order (serious, online warning, offline
    ''' warning, info), with a line break only between two of them. For example, with serious and
    ''' info set and all flags on, the result is the serious text, a newline, then the info text.
    ''' With nothing enabled or set, it returns an empty string.
    ''' </summary>
    Public Function GetToolTip(ByVal showSerious As Boolean, ByVal showOnlineWarnings As Boolean, _
            ByVal showOfflineWarnings As Boolean, ByVal showInfo As Boolean) As String
        Dim tt As New System.Text.StringBuilder
        If showSerious AndAlso Not String.IsNullOrEmpty(SeriousToolTip) Then
            tt.Append(SeriousToolTip)
        End If
        If showOnlineWarnings AndAlso Not String.IsNullOrEmpty(OnlineWarningToolTip) Then
            If tt.Length > 0 Then tt.AppendLine()
            tt.Append(OnlineWarningToolTip)
        End If
        If showOfflineWarnings AndAlso Not String.IsNullOrEmpty(OfflineWarningToolTip) Then
            If tt.Length > 0 Then tt.AppendLine()
            tt.Append(OfflineWarningToolTip)
        End If
        If showInfo AndAlso Not String.IsNullOrEmpty(InfoToolTip) Then
            If tt.Length > 0 Then tt.AppendLine()
            tt.Append(InfoToolTip)
        End If
        Return tt.ToString
    End Function
End Class

Friend Class ColumnTag
    Public ReadOnly Col As Xceed.Grid.Column
    Public ReadOnly ConfigRec As Lantarel.Breeze.DataImport.BreezeHourlyConfigRecord
    Public ReadOnly ContainsMCData As Boolean
    Public ReadOnly FormatSpecifier As String
    Public IsDataConstant, IsDataCalCounter As Boolean
    Public ReadOnly RelevantPID As RelevantPID
    Public ReadOnly CanEdit, CanEditUnderlyingData As Boolean
    ''' <summary>
    ''' The dpa argument is read only when the record's source is IOPID. When rec is Nothing,
    ''' FormatSpecifier stays Nothing and every flag stays False.
    ''' </summary>
    Public Sub New(ByVal di As Lantarel.Common.CedarAxBridge.DIWrapper, ByVal theColumn As Xceed.Grid.Column, ByVal rec As Lantarel.Breeze.DataImport.BreezeHourlyConfigRecord, _
            ByVal colContainsMCData As Boolean, ByVal dpa As Lantarel.Common.General.IDPA, ByVal rp As RelevantPID)
        Col = theColumn
        ConfigRec = rec
        ContainsMCData = colContainsMCData
        Me.RelevantPID = rp
        If rec IsNot Nothing Then FormatSpecifier = Lantarel.Breeze.DataImport.HourlyParameterFunctions.GetFormatString(rec.Parameter)

        'Determine whether editing is possible here
        CanEdit = False : CanEditUnderlyingData = False
        ' Only IOPID-sourced columns can be edited. The PID right that applies depends on whether
        ' the column shows MC data or plain values.
        If ConfigRec IsNot Nothing AndAlso ConfigRec.DataSourceType = Lantarel.Breeze.DataImport.DataSourceTypeEnum.IOPID Then
            If colContainsMCData Then
                CanEdit = Me.RelevantPID.CanEditMCInGrid
            Else
                CanEdit = Me.RelevantPID.CanEditValueInGrid
            End If
            ' CanEditUnderlyingData is set only when direct editing is refused and the PID lists
            ' underlying IOPIDs, so the two flags are never both True.
            If Not CanEdit Then
                CanEditUnderlyingData = (Me.RelevantPID.UnderlyingDBDataIOPIDs IsNot Nothing)
            End If
        End If

        'Determine whether data is constant
        If rec Is Nothing Then
        ElseIf rec.DataSourceType <> Lantarel.Breeze.DataImport.DataSourceTypeEnum.IOPID Then
            IsDataConstant = True
            If rec.DataSourceType = Lantarel.Breeze.DataImport.DataSourceTypeEnum.DIValue AndAlso rec.DataSourceConstant = Lantarel.Breeze.DataImport.DataSourceConstantEnum.USPOpSuccessCountContingent Then
                IsDataConstant = False
            End If
        Else
            If dpa.AreAllValuesTheSame Then
                IsDataConstant = True
            End If
        End If

        'Determine whether this is a CalCounter column
        If rec IsNot Nothing Then IsDataCalCounter = rec.IsQACalStatusDetailed
    End Sub
    ''' <summary>
    ''' Returns False when ConfigRec is Nothing, because the Get then ends without a Return.
    ''' </summary>
    Public ReadOnly Property IsUSPOpTimeColumn() As Boolean
        Get
            'User Supplied, Permanent parameter OpTime
            If ConfigRec IsNot Nothing Then Return ConfigRec.IsUSPOpTime
        End Get
    End Property
End Class

Friend Class HourRowTag
    Public TStamp As Date
    Public TStampCell As Xceed.Grid.DataCell
    Public HourRow As Xceed.Grid.DataRow
    Public Index As Integer
    Public ConflictRows() As Xceed.Grid.DataRow
    Public IsOnline, IsOnlineNull, IsOnlineNA As Boolean
    Public CumulativeOpHoursCount As Integer
    Public HasSeriousConflict, HasOnlineWarningConflict, HasOfflineWarningConflict, HasInfoConflict As Boolean
End Class

Friend Class ConflictRowTag
    Public Conflict As Lantarel.Breeze.ConflictCheck.OneConflict
    Public ConflictRow, HourRow As Xceed.Grid.DataRow
End Class

''' <summary>
''' Paints either a 1-based row index or a cumulative operating-hours count over the row selector,
''' chosen by RowNumberType.
''' </summary>
Friend Class NumberedRowSelector
    Inherits Xceed.Grid.RowSelector

    ''' <summary>
    ''' The grid builds each row's selector from this template. The copy constructor carries
    ''' mRowNumberType over, so per-row selectors keep the chosen numbering and do not fall back to
    ''' None.
    ''' </summary>
    Protected Overrides Function CreateInstance(ByVal parentRow As Xceed.Grid.Row) As Xceed.Grid.RowSelector
        Return New NumberedRowSelector(Me, parentRow)
    End Function

    Sub New()
        MyBase.New()
        Me.BackgroundImageAlignment = System.Drawing.ContentAlignment.MiddleRight
    End Sub
    Sub New(ByVal rowNumberType As RowNumberTypeEnum)
        MyBase.New()
        Me.BackgroundImageAlignment = System.Drawing.ContentAlignment.MiddleRight
        mRowNumberType = rowNumberType
    End Sub
    Protected Sub New(ByVal template As NumberedRowSelector, ByVal parentRow As Xceed.Grid.Row)
        MyBase.New(template, parentRow)
        Me.BackgroundImageAlignment = System.Drawing.ContentAlignment.MiddleRight
        mRowNumberType = template.mRowNumberType
    End Sub

    Protected Overrides Sub PaintForeground(ByVal e As Xceed.Grid.GridPaintEventArgs)
        If TypeOf Me.Row Is Xceed.Grid.DataRow Then
            Dim drStr As String = Nothing
            Dim dr As Xceed.Grid.DataRow = CType(Me.Row, Xceed.Grid.DataRow)
            MyBase.PaintForeground(e)
            Dim fontColor As System.Drawing.Color = Me.GetDisplayVisualStyle(Xceed.Grid.VisualGridElementState.Idle).ForeColor
            Dim bold As Boolean = False

            ' With None, or any type not listed here, drStr stays Nothing.
            Select Case Me.RowNumberType
                Case RowNumberTypeEnum.RowIndex
                    drStr = CStr(dr.Index + 1)

                ' The count is shown only for rows that are online or marked NA. A row whose
                ' online state is null is drawn bold in the serious-conflict colour.
                Case RowNumberTypeEnum.OpHours
                    If dr.Tag IsNot Nothing AndAlso TypeOf (dr.Tag) Is HourRowTag Then
                        Dim tag As HourRowTag = CType(dr.Tag, HourRowTag)
                        If tag.IsOnline OrElse tag.IsOnlineNA Then
                            drStr = tag.CumulativeOpHoursCount.ToString
                        End If
                        If tag.IsOnlineNull Then
                            'Mark row with questionable on-status
                            fontColor = EditorData.cConflictBackColorSerious
                            bold = True
                        End If
                        ' The count is compared as text, so only the exact value 168 is made bold.
                        If drStr = "168" Then bold = True   'Show a count of 168 hours in bold
                    End If
            End Select
            ' The base foreground has already been painted above. Exit Sub stops the final base
            ' call from painting it a second time after the custom text is drawn.
            If Not Lantarel.Common.General.StringRoutines.IsStringNZ(drStr) Then
                Dim ff As System.Drawing.Font = Me.Font
                If bold Then ff = New Drawing.Font(ff, Drawing.FontStyle.Bold)
                Dim brush As New Drawing.SolidBrush(fontColor)
                e.Graphics.DrawString(drStr, ff, brush, Me.ClientRectangle)
                brush.Dispose()
                ' The font is disposed only when it was created here for bold; otherwise it is the
                ' selector's own Font.
                If bold Then ff.Dispose()
                Exit Sub
            End If
        End If
        MyBase.PaintForeground(e)
    End Sub

    <Xceed.Grid.ApplyToDesigner(True)> _
    Public Property RowNumberType() As RowNumberTypeEnum
        Get
            Return mRowNumberType
        End Get
        Set(ByVal value As RowNumberTypeEnum)
            mRowNumberType = value
        End Set
    End Property
    ''' <summary>
    ''' New selectors start with no numbering until RowNumberType is set, either through the
    ''' property or the typed constructor.
    ''' </summary>
    Private mRowNumberType As RowNumberTypeEnum = RowNumberTypeEnum.None

End Class

End Namespace
