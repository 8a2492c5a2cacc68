<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form2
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form2))
        Me.lblDivCol = New System.Windows.Forms.Label()
        Me.cmbDivCol = New System.Windows.Forms.ComboBox()
        Me.lblFileNameCol = New System.Windows.Forms.Label()
        Me.cmbFileNameCol = New System.Windows.Forms.ComboBox()
        Me.btnImport = New System.Windows.Forms.Button()
        Me.btnReturn = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.lblGuide2 = New System.Windows.Forms.Label()
        Me.lblGuide1 = New System.Windows.Forms.Label()
        Me.btnFile = New System.Windows.Forms.Button()
        Me.txtFile = New System.Windows.Forms.TextBox()
        Me.lblFolder = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.ofdWork = New System.Windows.Forms.OpenFileDialog()
        Me.chkRow1 = New System.Windows.Forms.CheckBox()
        Me.lblEncoding = New System.Windows.Forms.Label()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.rbSJIS = New System.Windows.Forms.RadioButton()
        Me.rbUTF = New System.Windows.Forms.RadioButton()
        Me.chkExistDQ = New System.Windows.Forms.CheckBox()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblDivCol
        '
        Me.lblDivCol.Location = New System.Drawing.Point(12, 56)
        Me.lblDivCol.Name = "lblDivCol"
        Me.lblDivCol.Size = New System.Drawing.Size(290, 20)
        Me.lblDivCol.TabIndex = 1
        Me.lblDivCol.Text = "分割条件となる列番号："
        Me.lblDivCol.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cmbDivCol
        '
        Me.cmbDivCol.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbDivCol.FormattingEnabled = True
        Me.cmbDivCol.Location = New System.Drawing.Point(307, 56)
        Me.cmbDivCol.Name = "cmbDivCol"
        Me.cmbDivCol.Size = New System.Drawing.Size(76, 23)
        Me.cmbDivCol.TabIndex = 2
        '
        'lblFileNameCol
        '
        Me.lblFileNameCol.Location = New System.Drawing.Point(12, 88)
        Me.lblFileNameCol.Name = "lblFileNameCol"
        Me.lblFileNameCol.Size = New System.Drawing.Size(290, 20)
        Me.lblFileNameCol.TabIndex = 3
        Me.lblFileNameCol.Text = "ファイル名に付加する列番号："
        Me.lblFileNameCol.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cmbFileNameCol
        '
        Me.cmbFileNameCol.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbFileNameCol.FormattingEnabled = True
        Me.cmbFileNameCol.Location = New System.Drawing.Point(307, 88)
        Me.cmbFileNameCol.Name = "cmbFileNameCol"
        Me.cmbFileNameCol.Size = New System.Drawing.Size(76, 23)
        Me.cmbFileNameCol.TabIndex = 4
        '
        'btnImport
        '
        Me.btnImport.Location = New System.Drawing.Point(666, 167)
        Me.btnImport.Margin = New System.Windows.Forms.Padding(4)
        Me.btnImport.Name = "btnImport"
        Me.btnImport.Size = New System.Drawing.Size(117, 48)
        Me.btnImport.TabIndex = 16
        Me.btnImport.Text = "取込実行"
        Me.btnImport.UseVisualStyleBackColor = True
        '
        'btnReturn
        '
        Me.btnReturn.Location = New System.Drawing.Point(10, 167)
        Me.btnReturn.Margin = New System.Windows.Forms.Padding(4)
        Me.btnReturn.Name = "btnReturn"
        Me.btnReturn.Size = New System.Drawing.Size(117, 48)
        Me.btnReturn.TabIndex = 17
        Me.btnReturn.Text = "戻る"
        Me.btnReturn.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.lblGuide2)
        Me.Panel1.Controls.Add(Me.lblGuide1)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 250)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Padding = New System.Windows.Forms.Padding(30)
        Me.Panel1.Size = New System.Drawing.Size(796, 416)
        Me.Panel1.TabIndex = 21
        '
        'lblGuide2
        '
        Me.lblGuide2.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblGuide2.ForeColor = System.Drawing.Color.Red
        Me.lblGuide2.Location = New System.Drawing.Point(30, 336)
        Me.lblGuide2.Name = "lblGuide2"
        Me.lblGuide2.Size = New System.Drawing.Size(736, 71)
        Me.lblGuide2.TabIndex = 2
        Me.lblGuide2.Text = "出力しようとするものと同じファイル名のものが「Files」フォルダに既に存在する場合は、その作業ファイルについては出力を行いません。" &
    "改めて出力したい場合は、事前にフォルダ上から削除してください。" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'lblGuide1
        '
        Me.lblGuide1.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblGuide1.Location = New System.Drawing.Point(30, 30)
        Me.lblGuide1.Name = "lblGuide1"
        Me.lblGuide1.Size = New System.Drawing.Size(736, 306)
        Me.lblGuide1.TabIndex = 1
        Me.lblGuide1.Text = resources.GetString("lblGuide1.Text")
        '
        'btnFile
        '
        Me.btnFile.Location = New System.Drawing.Point(747, 19)
        Me.btnFile.Margin = New System.Windows.Forms.Padding(4)
        Me.btnFile.Name = "btnFile"
        Me.btnFile.Size = New System.Drawing.Size(33, 26)
        Me.btnFile.TabIndex = 24
        Me.btnFile.Text = "…"
        Me.btnFile.UseVisualStyleBackColor = True
        '
        'txtFile
        '
        Me.txtFile.Location = New System.Drawing.Point(201, 20)
        Me.txtFile.Margin = New System.Windows.Forms.Padding(4)
        Me.txtFile.Name = "txtFile"
        Me.txtFile.Size = New System.Drawing.Size(543, 22)
        Me.txtFile.TabIndex = 23
        Me.txtFile.Text = "C:\Usr\ELVITRO\SUISUI\Work"
        '
        'lblFolder
        '
        Me.lblFolder.Location = New System.Drawing.Point(12, 20)
        Me.lblFolder.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblFolder.Name = "lblFolder"
        Me.lblFolder.Size = New System.Drawing.Size(185, 22)
        Me.lblFolder.TabIndex = 22
        Me.lblFolder.Text = "CSVファイル："
        Me.lblFolder.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.Color.Gray
        Me.Label5.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Label5.Location = New System.Drawing.Point(0, 249)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(796, 1)
        Me.Label5.TabIndex = 25
        '
        'ofdWork
        '
        Me.ofdWork.DefaultExt = "csv"
        Me.ofdWork.Filter = "CSVファイル|*.csv|すべてのファイル|*.*"
        '
        'chkRow1
        '
        Me.chkRow1.AutoSize = True
        Me.chkRow1.Location = New System.Drawing.Point(461, 58)
        Me.chkRow1.Name = "chkRow1"
        Me.chkRow1.Size = New System.Drawing.Size(132, 19)
        Me.chkRow1.TabIndex = 26
        Me.chkRow1.Text = "1行目を無視する"
        Me.chkRow1.UseVisualStyleBackColor = True
        '
        'lblEncoding
        '
        Me.lblEncoding.Location = New System.Drawing.Point(12, 124)
        Me.lblEncoding.Name = "lblEncoding"
        Me.lblEncoding.Size = New System.Drawing.Size(290, 20)
        Me.lblEncoding.TabIndex = 27
        Me.lblEncoding.Text = "文字エンコーディング："
        Me.lblEncoding.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.rbSJIS)
        Me.Panel2.Controls.Add(Me.rbUTF)
        Me.Panel2.Location = New System.Drawing.Point(307, 117)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(221, 37)
        Me.Panel2.TabIndex = 28
        '
        'rbSJIS
        '
        Me.rbSJIS.AutoSize = True
        Me.rbSJIS.Location = New System.Drawing.Point(105, 8)
        Me.rbSJIS.Name = "rbSJIS"
        Me.rbSJIS.Size = New System.Drawing.Size(87, 19)
        Me.rbSJIS.TabIndex = 1
        Me.rbSJIS.TabStop = True
        Me.rbSJIS.Tag = ""
        Me.rbSJIS.Text = "Shift-JIS"
        Me.rbSJIS.UseVisualStyleBackColor = True
        '
        'rbUTF
        '
        Me.rbUTF.AutoSize = True
        Me.rbUTF.Location = New System.Drawing.Point(3, 8)
        Me.rbUTF.Name = "rbUTF"
        Me.rbUTF.Size = New System.Drawing.Size(71, 19)
        Me.rbUTF.TabIndex = 0
        Me.rbUTF.TabStop = True
        Me.rbUTF.Tag = ""
        Me.rbUTF.Text = "UTF-8"
        Me.rbUTF.UseVisualStyleBackColor = True
        '
        'chkExistDQ
        '
        Me.chkExistDQ.AutoSize = True
        Me.chkExistDQ.Location = New System.Drawing.Point(461, 83)
        Me.chkExistDQ.Name = "chkExistDQ"
        Me.chkExistDQ.Size = New System.Drawing.Size(201, 19)
        Me.chkExistDQ.TabIndex = 29
        Me.chkExistDQ.Text = "ダブルクォーテーション囲み有り"
        Me.chkExistDQ.UseVisualStyleBackColor = True
        '
        'Form2
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(796, 666)
        Me.Controls.Add(Me.chkExistDQ)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.lblEncoding)
        Me.Controls.Add(Me.chkRow1)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.btnFile)
        Me.Controls.Add(Me.txtFile)
        Me.Controls.Add(Me.lblFolder)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.btnReturn)
        Me.Controls.Add(Me.btnImport)
        Me.Controls.Add(Me.cmbFileNameCol)
        Me.Controls.Add(Me.lblFileNameCol)
        Me.Controls.Add(Me.cmbDivCol)
        Me.Controls.Add(Me.lblDivCol)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form2"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "一括取り込み"
        Me.Panel1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lblDivCol As Label
    Friend WithEvents cmbDivCol As ComboBox
    Friend WithEvents lblFileNameCol As Label
    Friend WithEvents cmbFileNameCol As ComboBox
    Friend WithEvents btnImport As Button
    Friend WithEvents btnReturn As Button
    Friend WithEvents Panel1 As Panel
    Friend WithEvents lblGuide1 As Label
    Friend WithEvents btnFile As Button
    Friend WithEvents txtFile As TextBox
    Friend WithEvents lblFolder As Label
    Friend WithEvents Label5 As Label
    Friend WithEvents ofdWork As OpenFileDialog
    Friend WithEvents lblGuide2 As Label
    Friend WithEvents chkRow1 As CheckBox
    Friend WithEvents lblEncoding As Label
    Friend WithEvents Panel2 As Panel
    Friend WithEvents rbSJIS As RadioButton
    Friend WithEvents rbUTF As RadioButton
    Friend WithEvents chkExistDQ As CheckBox
End Class
