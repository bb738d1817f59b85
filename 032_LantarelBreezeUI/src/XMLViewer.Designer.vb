Namespace Lantarel.Breeze.UI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class XMLViewer
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(XMLViewer))
        Me.XmlGridEditor1 = New Lantarel.Breeze.UI.Editors.SimpleXML.XMLGridEditor()
        Me.SuspendLayout()
        '
        'XmlGridEditor1
        '
        Me.XmlGridEditor1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.XmlGridEditor1.Location = New System.Drawing.Point(12, 12)
        Me.XmlGridEditor1.Name = "XmlGridEditor1"
        Me.XmlGridEditor1.Size = New System.Drawing.Size(513, 295)
        Me.XmlGridEditor1.TabIndex = 0
        '
        'XMLViewer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(537, 319)
        Me.Controls.Add(Me.XmlGridEditor1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "XMLViewer"
        Me.Text = "XMLViewer"
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents XmlGridEditor1 As Lantarel.Breeze.UI.Editors.SimpleXML.XMLGridEditor
End Class
End Namespace
