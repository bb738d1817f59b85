Namespace Lantarel.Breeze.UI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ConfigureQFU
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.components = New System.ComponentModel.Container()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.btnSaveAs = New System.Windows.Forms.Button()
        Me.btnNewFile = New System.Windows.Forms.Button()
        Me.btnOpenFile = New System.Windows.Forms.Button()
        Me.txtFacilityFile = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.PanelForXMLGrid = New System.Windows.Forms.Panel()
        Me.XmlGridEditor1 = New Lantarel.Breeze.UI.Editors.SimpleXML.XMLGridEditor()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.GroupBox1.SuspendLayout()
        Me.PanelForXMLGrid.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.btnSaveAs)
        Me.GroupBox1.Controls.Add(Me.btnNewFile)
        Me.GroupBox1.Controls.Add(Me.btnOpenFile)
        Me.GroupBox1.Controls.Add(Me.txtFacilityFile)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Location = New System.Drawing.Point(0, 119)
        Me.GroupBox1.Margin = New System.Windows.Forms.Padding(4)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Padding = New System.Windows.Forms.Padding(4)
        Me.GroupBox1.Size = New System.Drawing.Size(393, 110)
        Me.GroupBox1.TabIndex = 2
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Facility/Unit Configuration File"
        '
        'btnSaveAs
        '
        Me.btnSaveAs.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSaveAs.Location = New System.Drawing.Point(291, 71)
        Me.btnSaveAs.Margin = New System.Windows.Forms.Padding(4)
        Me.btnSaveAs.Name = "btnSaveAs"
        Me.btnSaveAs.Size = New System.Drawing.Size(95, 28)
        Me.btnSaveAs.TabIndex = 4
        Me.btnSaveAs.Text = "Save As..."
        Me.btnSaveAs.UseVisualStyleBackColor = True
        '
        'btnNewFile
        '
        Me.btnNewFile.Location = New System.Drawing.Point(101, 71)
        Me.btnNewFile.Margin = New System.Windows.Forms.Padding(4)
        Me.btnNewFile.Name = "btnNewFile"
        Me.btnNewFile.Size = New System.Drawing.Size(81, 28)
        Me.btnNewFile.TabIndex = 3
        Me.btnNewFile.Text = "New"
        Me.btnNewFile.UseVisualStyleBackColor = True
        '
        'btnOpenFile
        '
        Me.btnOpenFile.Location = New System.Drawing.Point(12, 71)
        Me.btnOpenFile.Margin = New System.Windows.Forms.Padding(4)
        Me.btnOpenFile.Name = "btnOpenFile"
        Me.btnOpenFile.Size = New System.Drawing.Size(81, 28)
        Me.btnOpenFile.TabIndex = 2
        Me.btnOpenFile.Text = "Open..."
        Me.btnOpenFile.UseVisualStyleBackColor = True
        '
        'txtFacilityFile
        '
        Me.txtFacilityFile.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtFacilityFile.DataBindings.Add(New System.Windows.Forms.Binding("Text", Global.My.MySettings.Default, "FacilityFile", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.txtFacilityFile.Location = New System.Drawing.Point(12, 39)
        Me.txtFacilityFile.Margin = New System.Windows.Forms.Padding(4)
        Me.txtFacilityFile.Name = "txtFacilityFile"
        Me.txtFacilityFile.Size = New System.Drawing.Size(372, 22)
        Me.txtFacilityFile.TabIndex = 1
        Me.txtFacilityFile.Text = Global.My.MySettings.Default.FacilityFile
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(8, 20)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(317, 17)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Facility and unit configuration is stored in this file:"
        '
        'btnSave
        '
        Me.btnSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSave.Location = New System.Drawing.Point(264, 70)
        Me.btnSave.Margin = New System.Windows.Forms.Padding(4)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(121, 28)
        Me.btnSave.TabIndex = 1
        Me.btnSave.Text = "Save Changes"
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.DefaultExt = "xml"
        Me.OpenFileDialog1.FileName = "Breeze75FacilityInfo.xml"
        '
        'SaveFileDialog1
        '
        Me.SaveFileDialog1.DefaultExt = "xml"
        Me.SaveFileDialog1.FileName = "Breeze75FacilityInfo.xml"
        '
        'PanelForXMLGrid
        '
        Me.PanelForXMLGrid.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PanelForXMLGrid.Controls.Add(Me.XmlGridEditor1)
        Me.PanelForXMLGrid.Location = New System.Drawing.Point(0, 0)
        Me.PanelForXMLGrid.Margin = New System.Windows.Forms.Padding(4)
        Me.PanelForXMLGrid.Name = "PanelForXMLGrid"
        Me.PanelForXMLGrid.Size = New System.Drawing.Size(393, 63)
        Me.PanelForXMLGrid.TabIndex = 3
        '
        'XmlGridEditor1
        '
        Me.XmlGridEditor1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.XmlGridEditor1.Location = New System.Drawing.Point(0, 0)
        Me.XmlGridEditor1.Margin = New System.Windows.Forms.Padding(5)
        Me.XmlGridEditor1.Name = "XmlGridEditor1"
        Me.XmlGridEditor1.Size = New System.Drawing.Size(393, 63)
        Me.XmlGridEditor1.TabIndex = 0
        '
        'ConfigureQFU
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.PanelForXMLGrid)
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.GroupBox1)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "ConfigureQFU"
        Me.Size = New System.Drawing.Size(393, 231)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.PanelForXMLGrid.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Private WithEvents Label1 As System.Windows.Forms.Label
    Private WithEvents btnSaveAs As System.Windows.Forms.Button
    Private WithEvents btnNewFile As System.Windows.Forms.Button
    Private WithEvents txtFacilityFile As System.Windows.Forms.TextBox
    Private WithEvents btnSave As System.Windows.Forms.Button
    Private WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Private WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Private WithEvents btnOpenFile As System.Windows.Forms.Button
    Friend WithEvents PanelForXMLGrid As System.Windows.Forms.Panel
    Friend WithEvents XmlGridEditor1 As Lantarel.Breeze.UI.Editors.SimpleXML.XMLGridEditor
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip

End Class
End Namespace
