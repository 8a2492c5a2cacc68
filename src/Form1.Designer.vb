<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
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

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.pnlTop = New System.Windows.Forms.Panel()
        Me.pnlHeader = New System.Windows.Forms.Panel()
        Me.btnFolder = New System.Windows.Forms.Button()
        Me.txtFolder = New System.Windows.Forms.TextBox()
        Me.lblFolder = New System.Windows.Forms.Label()
        Me.picQR = New System.Windows.Forms.PictureBox()
        Me.txtPortNumber = New System.Windows.Forms.TextBox()
        Me.lblPortNumber = New System.Windows.Forms.Label()
        Me.lblIpAddress = New System.Windows.Forms.Label()
        Me.cmbIpAddress = New System.Windows.Forms.ComboBox()
        Me.pnlRight = New System.Windows.Forms.Panel()
        Me.btnSwitch = New System.Windows.Forms.Button()
        Me.pnlMiddle = New System.Windows.Forms.Panel()
        Me.fbdWork = New System.Windows.Forms.FolderBrowserDialog()
        Me.pnlList = New System.Windows.Forms.Panel()
        Me.lstHistory = New System.Windows.Forms.ListBox()
        Me.txtHistory = New System.Windows.Forms.TextBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.txtLicense = New System.Windows.Forms.TextBox()
        Me.btnImport = New System.Windows.Forms.Button()
        Me.pnlHeader.SuspendLayout()
        CType(Me.picQR, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlRight.SuspendLayout()
        Me.pnlList.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlTop
        '
        Me.pnlTop.BackColor = System.Drawing.Color.Silver
        Me.pnlTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlTop.Location = New System.Drawing.Point(0, 0)
        Me.pnlTop.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.pnlTop.Name = "pnlTop"
        Me.pnlTop.Size = New System.Drawing.Size(832, 1)
        Me.pnlTop.TabIndex = 7
        '
        'pnlHeader
        '
        Me.pnlHeader.BackColor = System.Drawing.Color.WhiteSmoke
        Me.pnlHeader.Controls.Add(Me.btnImport)
        Me.pnlHeader.Controls.Add(Me.btnFolder)
        Me.pnlHeader.Controls.Add(Me.txtFolder)
        Me.pnlHeader.Controls.Add(Me.lblFolder)
        Me.pnlHeader.Controls.Add(Me.picQR)
        Me.pnlHeader.Controls.Add(Me.txtPortNumber)
        Me.pnlHeader.Controls.Add(Me.lblPortNumber)
        Me.pnlHeader.Controls.Add(Me.lblIpAddress)
        Me.pnlHeader.Controls.Add(Me.cmbIpAddress)
        Me.pnlHeader.Controls.Add(Me.pnlRight)
        Me.pnlHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlHeader.Location = New System.Drawing.Point(0, 1)
        Me.pnlHeader.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.pnlHeader.Name = "pnlHeader"
        Me.pnlHeader.Size = New System.Drawing.Size(832, 115)
        Me.pnlHeader.TabIndex = 8
        '
        'btnFolder
        '
        Me.btnFolder.Location = New System.Drawing.Point(775, 14)
        Me.btnFolder.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.btnFolder.Name = "btnFolder"
        Me.btnFolder.Size = New System.Drawing.Size(33, 26)
        Me.btnFolder.TabIndex = 14
        Me.btnFolder.Text = "…"
        Me.btnFolder.UseVisualStyleBackColor = True
        '
        'txtFolder
        '
        Me.txtFolder.Location = New System.Drawing.Point(239, 15)
        Me.txtFolder.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txtFolder.Name = "txtFolder"
        Me.txtFolder.Size = New System.Drawing.Size(533, 22)
        Me.txtFolder.TabIndex = 13
        Me.txtFolder.Text = "C:\Usr\ELVITRO\SUISUI\Work"
        '
        'lblFolder
        '
        Me.lblFolder.Location = New System.Drawing.Point(120, 15)
        Me.lblFolder.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblFolder.Name = "lblFolder"
        Me.lblFolder.Size = New System.Drawing.Size(111, 22)
        Me.lblFolder.TabIndex = 12
        Me.lblFolder.Text = "フォルダ:"
        Me.lblFolder.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'picQR
        '
        Me.picQR.BackColor = System.Drawing.Color.White
        Me.picQR.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.picQR.Location = New System.Drawing.Point(4, 4)
        Me.picQR.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.picQR.Name = "picQR"
        Me.picQR.Size = New System.Drawing.Size(112, 105)
        Me.picQR.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.picQR.TabIndex = 11
        Me.picQR.TabStop = False
        '
        'txtPortNumber
        '
        Me.txtPortNumber.Location = New System.Drawing.Point(239, 78)
        Me.txtPortNumber.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txtPortNumber.Name = "txtPortNumber"
        Me.txtPortNumber.Size = New System.Drawing.Size(159, 22)
        Me.txtPortNumber.TabIndex = 9
        Me.txtPortNumber.Text = "65001"
        '
        'lblPortNumber
        '
        Me.lblPortNumber.Location = New System.Drawing.Point(120, 78)
        Me.lblPortNumber.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblPortNumber.Name = "lblPortNumber"
        Me.lblPortNumber.Size = New System.Drawing.Size(111, 22)
        Me.lblPortNumber.TabIndex = 8
        Me.lblPortNumber.Text = "ポート番号:"
        Me.lblPortNumber.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblIpAddress
        '
        Me.lblIpAddress.Location = New System.Drawing.Point(120, 45)
        Me.lblIpAddress.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblIpAddress.Name = "lblIpAddress"
        Me.lblIpAddress.Size = New System.Drawing.Size(111, 22)
        Me.lblIpAddress.TabIndex = 7
        Me.lblIpAddress.Text = "IPアドレス:"
        Me.lblIpAddress.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cmbIpAddress
        '
        Me.cmbIpAddress.FormattingEnabled = True
        Me.cmbIpAddress.Items.AddRange(New Object() {"192.168.0.143"})
        Me.cmbIpAddress.Location = New System.Drawing.Point(239, 45)
        Me.cmbIpAddress.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.cmbIpAddress.Name = "cmbIpAddress"
        Me.cmbIpAddress.Size = New System.Drawing.Size(159, 23)
        Me.cmbIpAddress.TabIndex = 6
        '
        'pnlRight
        '
        Me.pnlRight.Controls.Add(Me.btnSwitch)
        Me.pnlRight.Dock = System.Windows.Forms.DockStyle.Right
        Me.pnlRight.Location = New System.Drawing.Point(600, 0)
        Me.pnlRight.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.pnlRight.Name = "pnlRight"
        Me.pnlRight.Size = New System.Drawing.Size(232, 115)
        Me.pnlRight.TabIndex = 0
        Me.pnlRight.TabStop = True
        '
        'btnSwitch
        '
        Me.btnSwitch.Location = New System.Drawing.Point(59, 54)
        Me.btnSwitch.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.btnSwitch.Name = "btnSwitch"
        Me.btnSwitch.Size = New System.Drawing.Size(160, 48)
        Me.btnSwitch.TabIndex = 0
        Me.btnSwitch.Text = "待受開始"
        Me.btnSwitch.UseVisualStyleBackColor = True
        '
        'pnlMiddle
        '
        Me.pnlMiddle.BackColor = System.Drawing.Color.Silver
        Me.pnlMiddle.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlMiddle.Location = New System.Drawing.Point(0, 116)
        Me.pnlMiddle.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.pnlMiddle.Name = "pnlMiddle"
        Me.pnlMiddle.Size = New System.Drawing.Size(832, 1)
        Me.pnlMiddle.TabIndex = 9
        '
        'pnlList
        '
        Me.pnlList.BackColor = System.Drawing.Color.WhiteSmoke
        Me.pnlList.Controls.Add(Me.lstHistory)
        Me.pnlList.Controls.Add(Me.txtHistory)
        Me.pnlList.Controls.Add(Me.Panel1)
        Me.pnlList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlList.Location = New System.Drawing.Point(0, 117)
        Me.pnlList.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.pnlList.Name = "pnlList"
        Me.pnlList.Padding = New System.Windows.Forms.Padding(7, 6, 7, 6)
        Me.pnlList.Size = New System.Drawing.Size(832, 422)
        Me.pnlList.TabIndex = 11
        '
        'lstHistory
        '
        Me.lstHistory.BackColor = System.Drawing.Color.White
        Me.lstHistory.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lstHistory.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lstHistory.FormattingEnabled = True
        Me.lstHistory.ItemHeight = 15
        Me.lstHistory.Location = New System.Drawing.Point(7, 6)
        Me.lstHistory.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.lstHistory.Name = "lstHistory"
        Me.lstHistory.Size = New System.Drawing.Size(818, 263)
        Me.lstHistory.TabIndex = 18
        '
        'txtHistory
        '
        Me.txtHistory.BackColor = System.Drawing.Color.WhiteSmoke
        Me.txtHistory.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtHistory.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.txtHistory.Location = New System.Drawing.Point(7, 269)
        Me.txtHistory.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txtHistory.Multiline = True
        Me.txtHistory.Name = "txtHistory"
        Me.txtHistory.ReadOnly = True
        Me.txtHistory.Size = New System.Drawing.Size(818, 83)
        Me.txtHistory.TabIndex = 17
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.txtLicense)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(7, 352)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(818, 64)
        Me.Panel1.TabIndex = 16
        '
        'txtLicense
        '
        Me.txtLicense.BackColor = System.Drawing.Color.WhiteSmoke
        Me.txtLicense.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtLicense.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.txtLicense.Location = New System.Drawing.Point(0, 10)
        Me.txtLicense.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txtLicense.Multiline = True
        Me.txtLicense.Name = "txtLicense"
        Me.txtLicense.ReadOnly = True
        Me.txtLicense.Size = New System.Drawing.Size(818, 54)
        Me.txtLicense.TabIndex = 15
        '
        'btnImport
        '
        Me.btnImport.Location = New System.Drawing.Point(475, 54)
        Me.btnImport.Margin = New System.Windows.Forms.Padding(4)
        Me.btnImport.Name = "btnImport"
        Me.btnImport.Size = New System.Drawing.Size(117, 48)
        Me.btnImport.TabIndex = 15
        Me.btnImport.Text = "一括取り込み"
        Me.btnImport.UseVisualStyleBackColor = True
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.WhiteSmoke
        Me.ClientSize = New System.Drawing.Size(832, 539)
        Me.Controls.Add(Me.pnlList)
        Me.Controls.Add(Me.pnlMiddle)
        Me.Controls.Add(Me.pnlHeader)
        Me.Controls.Add(Me.pnlTop)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.MinimumSize = New System.Drawing.Size(847, 151)
        Me.Name = "Form1"
        Me.Text = "SUISUI SERVER"
        Me.pnlHeader.ResumeLayout(False)
        Me.pnlHeader.PerformLayout()
        CType(Me.picQR, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlRight.ResumeLayout(False)
        Me.pnlList.ResumeLayout(False)
        Me.pnlList.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pnlTop As System.Windows.Forms.Panel
    Friend WithEvents pnlHeader As System.Windows.Forms.Panel
    Friend WithEvents picQR As System.Windows.Forms.PictureBox
    Friend WithEvents txtPortNumber As System.Windows.Forms.TextBox
    Friend WithEvents lblPortNumber As System.Windows.Forms.Label
    Friend WithEvents lblIpAddress As System.Windows.Forms.Label
    Friend WithEvents cmbIpAddress As System.Windows.Forms.ComboBox
    Friend WithEvents pnlMiddle As System.Windows.Forms.Panel
    Friend WithEvents txtFolder As System.Windows.Forms.TextBox
    Friend WithEvents lblFolder As System.Windows.Forms.Label
    Friend WithEvents btnFolder As System.Windows.Forms.Button
    Friend WithEvents fbdWork As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents pnlRight As System.Windows.Forms.Panel
    Friend WithEvents btnSwitch As System.Windows.Forms.Button
    Friend WithEvents pnlList As System.Windows.Forms.Panel
    Friend WithEvents lstHistory As System.Windows.Forms.ListBox
    Friend WithEvents txtHistory As System.Windows.Forms.TextBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents txtLicense As System.Windows.Forms.TextBox
    Friend WithEvents btnImport As System.Windows.Forms.Button
End Class
