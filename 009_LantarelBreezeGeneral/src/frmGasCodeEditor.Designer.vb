<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmGasCodeEditor
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.cmdOK = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.txtGasCode = New System.Windows.Forms.TextBox
        Me.PRM = New System.Windows.Forms.CheckBox
        Me.CH4 = New System.Windows.Forms.CheckBox
        Me.BALN = New System.Windows.Forms.CheckBox
        Me.SO2 = New System.Windows.Forms.CheckBox
        Me.NO = New System.Windows.Forms.CheckBox
        Me.NO2 = New System.Windows.Forms.CheckBox
        Me.CO2 = New System.Windows.Forms.CheckBox
        Me.AIR = New System.Windows.Forms.CheckBox
        Me.CO = New System.Windows.Forms.CheckBox
        Me.GMIS = New System.Windows.Forms.CheckBox
        Me.SRM = New System.Windows.Forms.CheckBox
        Me.N2O = New System.Windows.Forms.CheckBox
        Me.BALA = New System.Windows.Forms.CheckBox
        Me.NOX = New System.Windows.Forms.CheckBox
        Me.PPN = New System.Windows.Forms.CheckBox
        Me.O2 = New System.Windows.Forms.CheckBox
        Me.H2S = New System.Windows.Forms.CheckBox
        Me.HE = New System.Windows.Forms.CheckBox
        Me.ZERO = New System.Windows.Forms.CheckBox
        Me.NTRM = New System.Windows.Forms.CheckBox
        Me.RGM = New System.Windows.Forms.CheckBox
        Me.APPVD = New System.Windows.Forms.CheckBox
        Me.SuspendLayout()
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(186, 402)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(102, 30)
        Me.cmdOK.TabIndex = 24
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(294, 402)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(98, 30)
        Me.cmdCancel.TabIndex = 25
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'txtGasCode
        '
        Me.txtGasCode.Location = New System.Drawing.Point(12, 12)
        Me.txtGasCode.Name = "txtGasCode"
        Me.txtGasCode.Size = New System.Drawing.Size(368, 20)
        Me.txtGasCode.TabIndex = 1
        '
        'PRM
        '
        Me.PRM.AutoSize = True
        Me.PRM.Location = New System.Drawing.Point(12, 356)
        Me.PRM.Name = "PRM"
        Me.PRM.Size = New System.Drawing.Size(338, 17)
        Me.PRM.TabIndex = 22
        Me.PRM.Text = "PRM - SRM-equivalent compressed gas primary reference material"
        Me.PRM.UseVisualStyleBackColor = True
        '
        'CH4
        '
        Me.CH4.AutoSize = True
        Me.CH4.Location = New System.Drawing.Point(208, 135)
        Me.CH4.Name = "CH4"
        Me.CH4.Size = New System.Drawing.Size(98, 17)
        Me.CH4.TabIndex = 13
        Me.CH4.Text = "CH4 - Methane"
        Me.CH4.UseVisualStyleBackColor = True
        '
        'BALN
        '
        Me.BALN.AutoSize = True
        Me.BALN.Location = New System.Drawing.Point(12, 43)
        Me.BALN.Name = "BALN"
        Me.BALN.Size = New System.Drawing.Size(177, 17)
        Me.BALN.TabIndex = 2
        Me.BALN.Text = "BALN - Balance Gas is Nitrogen"
        Me.BALN.UseVisualStyleBackColor = True
        '
        'SO2
        '
        Me.SO2.AutoSize = True
        Me.SO2.Location = New System.Drawing.Point(12, 66)
        Me.SO2.Name = "SO2"
        Me.SO2.Size = New System.Drawing.Size(47, 17)
        Me.SO2.TabIndex = 3
        Me.SO2.Text = "SO2"
        Me.SO2.UseVisualStyleBackColor = True
        '
        'NO
        '
        Me.NO.AutoSize = True
        Me.NO.Location = New System.Drawing.Point(12, 89)
        Me.NO.Name = "NO"
        Me.NO.Size = New System.Drawing.Size(42, 17)
        Me.NO.TabIndex = 4
        Me.NO.Text = "NO"
        Me.NO.UseVisualStyleBackColor = True
        '
        'NO2
        '
        Me.NO2.AutoSize = True
        Me.NO2.Location = New System.Drawing.Point(12, 112)
        Me.NO2.Name = "NO2"
        Me.NO2.Size = New System.Drawing.Size(48, 17)
        Me.NO2.TabIndex = 5
        Me.NO2.Text = "NO2"
        Me.NO2.UseVisualStyleBackColor = True
        '
        'CO2
        '
        Me.CO2.AutoSize = True
        Me.CO2.Location = New System.Drawing.Point(12, 135)
        Me.CO2.Name = "CO2"
        Me.CO2.Size = New System.Drawing.Size(47, 17)
        Me.CO2.TabIndex = 6
        Me.CO2.Text = "CO2"
        Me.CO2.UseVisualStyleBackColor = True
        '
        'AIR
        '
        Me.AIR.AutoSize = True
        Me.AIR.Location = New System.Drawing.Point(12, 241)
        Me.AIR.Name = "AIR"
        Me.AIR.Size = New System.Drawing.Size(299, 17)
        Me.AIR.TabIndex = 17
        Me.AIR.Text = "AIR - ONLY for high-level O2 gas;  do not use for zero gas"
        Me.AIR.UseVisualStyleBackColor = True
        '
        'CO
        '
        Me.CO.AutoSize = True
        Me.CO.Location = New System.Drawing.Point(12, 158)
        Me.CO.Name = "CO"
        Me.CO.Size = New System.Drawing.Size(41, 17)
        Me.CO.TabIndex = 7
        Me.CO.Text = "CO"
        Me.CO.UseVisualStyleBackColor = True
        '
        'GMIS
        '
        Me.GMIS.AutoSize = True
        Me.GMIS.Location = New System.Drawing.Point(12, 310)
        Me.GMIS.Name = "GMIS"
        Me.GMIS.Size = New System.Drawing.Size(257, 17)
        Me.GMIS.TabIndex = 20
        Me.GMIS.Text = "GMIS - Gas manufacturer's intermediate standard"
        Me.GMIS.UseVisualStyleBackColor = True
        '
        'SRM
        '
        Me.SRM.AutoSize = True
        Me.SRM.Location = New System.Drawing.Point(12, 264)
        Me.SRM.Name = "SRM"
        Me.SRM.Size = New System.Drawing.Size(189, 17)
        Me.SRM.TabIndex = 18
        Me.SRM.Text = "SRM - Standard reference material"
        Me.SRM.UseVisualStyleBackColor = True
        '
        'N2O
        '
        Me.N2O.AutoSize = True
        Me.N2O.Location = New System.Drawing.Point(208, 89)
        Me.N2O.Name = "N2O"
        Me.N2O.Size = New System.Drawing.Size(120, 17)
        Me.N2O.TabIndex = 11
        Me.N2O.Text = "N2O - Nitrous Oxide"
        Me.N2O.UseVisualStyleBackColor = True
        '
        'BALA
        '
        Me.BALA.AutoSize = True
        Me.BALA.Location = New System.Drawing.Point(208, 43)
        Me.BALA.Name = "BALA"
        Me.BALA.Size = New System.Drawing.Size(148, 17)
        Me.BALA.TabIndex = 9
        Me.BALA.Text = "BALA - Balance Gas is Air"
        Me.BALA.UseVisualStyleBackColor = True
        '
        'NOX
        '
        Me.NOX.AutoSize = True
        Me.NOX.Location = New System.Drawing.Point(208, 66)
        Me.NOX.Name = "NOX"
        Me.NOX.Size = New System.Drawing.Size(172, 17)
        Me.NOX.TabIndex = 10
        Me.NOX.Text = "NOX - Total Oxides of Nitrogen"
        Me.NOX.UseVisualStyleBackColor = True
        '
        'PPN
        '
        Me.PPN.AutoSize = True
        Me.PPN.Location = New System.Drawing.Point(208, 112)
        Me.PPN.Name = "PPN"
        Me.PPN.Size = New System.Drawing.Size(97, 17)
        Me.PPN.TabIndex = 12
        Me.PPN.Text = "PPN - Propane"
        Me.PPN.UseVisualStyleBackColor = True
        '
        'O2
        '
        Me.O2.AutoSize = True
        Me.O2.Location = New System.Drawing.Point(12, 181)
        Me.O2.Name = "O2"
        Me.O2.Size = New System.Drawing.Size(40, 17)
        Me.O2.TabIndex = 8
        Me.O2.Text = "O2"
        Me.O2.UseVisualStyleBackColor = True
        '
        'H2S
        '
        Me.H2S.AutoSize = True
        Me.H2S.Location = New System.Drawing.Point(208, 181)
        Me.H2S.Name = "H2S"
        Me.H2S.Size = New System.Drawing.Size(137, 17)
        Me.H2S.TabIndex = 15
        Me.H2S.Text = "H2S - Hydrogen Sulfide"
        Me.H2S.UseVisualStyleBackColor = True
        '
        'HE
        '
        Me.HE.AutoSize = True
        Me.HE.Location = New System.Drawing.Point(208, 158)
        Me.HE.Name = "HE"
        Me.HE.Size = New System.Drawing.Size(82, 17)
        Me.HE.TabIndex = 14
        Me.HE.Text = "HE - Helium"
        Me.HE.UseVisualStyleBackColor = True
        '
        'ZERO
        '
        Me.ZERO.AutoSize = True
        Me.ZERO.Location = New System.Drawing.Point(12, 379)
        Me.ZERO.Name = "ZERO"
        Me.ZERO.Size = New System.Drawing.Size(187, 17)
        Me.ZERO.TabIndex = 23
        Me.ZERO.Text = "ZERO - RATA Zero reference gas"
        Me.ZERO.UseVisualStyleBackColor = True
        '
        'NTRM
        '
        Me.NTRM.AutoSize = True
        Me.NTRM.Location = New System.Drawing.Point(12, 287)
        Me.NTRM.Name = "NTRM"
        Me.NTRM.Size = New System.Drawing.Size(229, 17)
        Me.NTRM.TabIndex = 19
        Me.NTRM.Text = "NTRM - NIST- traceable reference material"
        Me.NTRM.UseVisualStyleBackColor = True
        '
        'RGM
        '
        Me.RGM.AutoSize = True
        Me.RGM.Location = New System.Drawing.Point(12, 333)
        Me.RGM.Name = "RGM"
        Me.RGM.Size = New System.Drawing.Size(162, 17)
        Me.RGM.TabIndex = 21
        Me.RGM.Text = "RGM - Research gas mixture"
        Me.RGM.UseVisualStyleBackColor = True
        '
        'APPVD
        '
        Me.APPVD.AutoSize = True
        Me.APPVD.Location = New System.Drawing.Point(12, 218)
        Me.APPVD.Name = "APPVD"
        Me.APPVD.Size = New System.Drawing.Size(260, 17)
        Me.APPVD.TabIndex = 16
        Me.APPVD.Text = "APPVD - Other EPA-approved Protocol gas blend"
        Me.APPVD.UseVisualStyleBackColor = True
        '
        'frmGasCodeEditor
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(398, 436)
        Me.Controls.Add(Me.APPVD)
        Me.Controls.Add(Me.RGM)
        Me.Controls.Add(Me.NTRM)
        Me.Controls.Add(Me.ZERO)
        Me.Controls.Add(Me.HE)
        Me.Controls.Add(Me.H2S)
        Me.Controls.Add(Me.O2)
        Me.Controls.Add(Me.PPN)
        Me.Controls.Add(Me.NOX)
        Me.Controls.Add(Me.BALA)
        Me.Controls.Add(Me.N2O)
        Me.Controls.Add(Me.SRM)
        Me.Controls.Add(Me.GMIS)
        Me.Controls.Add(Me.CO)
        Me.Controls.Add(Me.AIR)
        Me.Controls.Add(Me.CO2)
        Me.Controls.Add(Me.NO2)
        Me.Controls.Add(Me.NO)
        Me.Controls.Add(Me.SO2)
        Me.Controls.Add(Me.BALN)
        Me.Controls.Add(Me.CH4)
        Me.Controls.Add(Me.PRM)
        Me.Controls.Add(Me.txtGasCode)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmGasCodeEditor"
        Me.Text = "Gas Code"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents txtGasCode As System.Windows.Forms.TextBox
    Friend WithEvents PRM As System.Windows.Forms.CheckBox
    Friend WithEvents CH4 As System.Windows.Forms.CheckBox
    Friend WithEvents BALN As System.Windows.Forms.CheckBox
    Friend WithEvents SO2 As System.Windows.Forms.CheckBox
    Friend WithEvents NO As System.Windows.Forms.CheckBox
    Friend WithEvents NO2 As System.Windows.Forms.CheckBox
    Friend WithEvents CO2 As System.Windows.Forms.CheckBox
    Friend WithEvents AIR As System.Windows.Forms.CheckBox
    Friend WithEvents CO As System.Windows.Forms.CheckBox
    Friend WithEvents GMIS As System.Windows.Forms.CheckBox
    Friend WithEvents SRM As System.Windows.Forms.CheckBox
    Friend WithEvents N2O As System.Windows.Forms.CheckBox
    Friend WithEvents BALA As System.Windows.Forms.CheckBox
    Friend WithEvents NOX As System.Windows.Forms.CheckBox
    Friend WithEvents PPN As System.Windows.Forms.CheckBox
    Friend WithEvents O2 As System.Windows.Forms.CheckBox
    Friend WithEvents H2S As System.Windows.Forms.CheckBox
    Friend WithEvents HE As System.Windows.Forms.CheckBox
    Friend WithEvents ZERO As System.Windows.Forms.CheckBox
    Friend WithEvents NTRM As System.Windows.Forms.CheckBox
    Friend WithEvents RGM As System.Windows.Forms.CheckBox
    Friend WithEvents APPVD As System.Windows.Forms.CheckBox
End Class
