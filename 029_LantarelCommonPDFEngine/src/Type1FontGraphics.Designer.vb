<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Type1FontGraphics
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
        Me.lblArialFont = New System.Windows.Forms.Label()
        Me.lblTimesFont = New System.Windows.Forms.Label()
        Me.lblCourierFont = New System.Windows.Forms.Label()
        Me.lblSymbolFont = New System.Windows.Forms.Label()
        Me.lblDingFont = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'lblArialFont
        '
        Me.lblArialFont.AutoSize = True
        Me.lblArialFont.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblArialFont.Location = New System.Drawing.Point(10, 16)
        Me.lblArialFont.Name = "lblArialFont"
        Me.lblArialFont.Size = New System.Drawing.Size(53, 14)
        Me.lblArialFont.TabIndex = 0
        Me.lblArialFont.Text = "Arial Text"
        '
        'lblTimesFont
        '
        Me.lblTimesFont.AutoSize = True
        Me.lblTimesFont.Font = New System.Drawing.Font("Times New Roman", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTimesFont.Location = New System.Drawing.Point(10, 39)
        Me.lblTimesFont.Name = "lblTimesFont"
        Me.lblTimesFont.Size = New System.Drawing.Size(62, 14)
        Me.lblTimesFont.TabIndex = 1
        Me.lblTimesFont.Text = "Times Text"
        '
        'lblCourierFont
        '
        Me.lblCourierFont.AutoSize = True
        Me.lblCourierFont.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCourierFont.Location = New System.Drawing.Point(10, 62)
        Me.lblCourierFont.Name = "lblCourierFont"
        Me.lblCourierFont.Size = New System.Drawing.Size(91, 14)
        Me.lblCourierFont.TabIndex = 2
        Me.lblCourierFont.Text = "Courier Text"
        '
        'lblSymbolFont
        '
        Me.lblSymbolFont.AutoSize = True
        Me.lblSymbolFont.Font = New System.Drawing.Font("Symbol", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.lblSymbolFont.Location = New System.Drawing.Point(12, 86)
        Me.lblSymbolFont.Name = "lblSymbolFont"
        Me.lblSymbolFont.Size = New System.Drawing.Size(65, 13)
        Me.lblSymbolFont.TabIndex = 3
        Me.lblSymbolFont.Text = "Symbol Text"
        '
        'lblDingFont
        '
        Me.lblDingFont.AutoSize = True
        Me.lblDingFont.Font = New System.Drawing.Font("Wingdings", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDingFont.Location = New System.Drawing.Point(12, 110)
        Me.lblDingFont.Name = "lblDingFont"
        Me.lblDingFont.Size = New System.Drawing.Size(82, 14)
        Me.lblDingFont.TabIndex = 4
        Me.lblDingFont.Text = "WingDings Text"
        '
        'Type1FontBases
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(181, 137)
        Me.Controls.Add(Me.lblDingFont)
        Me.Controls.Add(Me.lblSymbolFont)
        Me.Controls.Add(Me.lblCourierFont)
        Me.Controls.Add(Me.lblTimesFont)
        Me.Controls.Add(Me.lblArialFont)
        Me.Name = "Type1FontBases"
        Me.Opacity = 0
        Me.Text = "FontHolder"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblArialFont As System.Windows.Forms.Label
    Friend WithEvents lblTimesFont As System.Windows.Forms.Label
    Friend WithEvents lblCourierFont As System.Windows.Forms.Label
    Friend WithEvents lblSymbolFont As System.Windows.Forms.Label
    Friend WithEvents lblDingFont As System.Windows.Forms.Label
End Class
