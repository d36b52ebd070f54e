<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MaintenanceForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MaintenanceForm))
        Me.TxtBackupFolderPath = New System.Windows.Forms.TextBox()
        Me.BtnExecute = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.BtnBackupFolderSelector = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.BtnOutputFolderSelector = New System.Windows.Forms.Button()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TxtOutputFolderPath = New System.Windows.Forms.TextBox()
        Me.BackgroundWorker1 = New System.ComponentModel.BackgroundWorker()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.PnlProgress = New System.Windows.Forms.Panel()
        Me.LblPercentage = New System.Windows.Forms.Label()
        Me.CheckBox2 = New System.Windows.Forms.CheckBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.GroupBox1.SuspendLayout()
        Me.PnlProgress.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TxtBackupFolderPath
        '
        Me.TxtBackupFolderPath.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TxtBackupFolderPath.Font = New System.Drawing.Font("Meiryo UI", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.TxtBackupFolderPath.Location = New System.Drawing.Point(103, 72)
        Me.TxtBackupFolderPath.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TxtBackupFolderPath.Name = "TxtBackupFolderPath"
        Me.TxtBackupFolderPath.Size = New System.Drawing.Size(620, 26)
        Me.TxtBackupFolderPath.TabIndex = 1
        '
        'BtnExecute
        '
        Me.BtnExecute.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.BtnExecute.Font = New System.Drawing.Font("Meiryo UI", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.BtnExecute.ForeColor = System.Drawing.Color.FromArgb(CType(CType(70, Byte), Integer), CType(CType(70, Byte), Integer), CType(CType(70, Byte), Integer))
        Me.BtnExecute.Location = New System.Drawing.Point(583, 153)
        Me.BtnExecute.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.BtnExecute.Name = "BtnExecute"
        Me.BtnExecute.Size = New System.Drawing.Size(100, 32)
        Me.BtnExecute.TabIndex = 2
        Me.BtnExecute.Text = "実行"
        Me.BtnExecute.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Meiryo UI", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(70, Byte), Integer), CType(CType(70, Byte), Integer), CType(CType(70, Byte), Integer))
        Me.Label2.Location = New System.Drawing.Point(13, 75)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(82, 19)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "対象フォルダ"
        '
        'BtnBackupFolderSelector
        '
        Me.BtnBackupFolderSelector.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.BtnBackupFolderSelector.Font = New System.Drawing.Font("Meiryo UI", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.BtnBackupFolderSelector.ForeColor = System.Drawing.Color.FromArgb(CType(CType(70, Byte), Integer), CType(CType(70, Byte), Integer), CType(CType(70, Byte), Integer))
        Me.BtnBackupFolderSelector.Location = New System.Drawing.Point(731, 71)
        Me.BtnBackupFolderSelector.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.BtnBackupFolderSelector.Name = "BtnBackupFolderSelector"
        Me.BtnBackupFolderSelector.Size = New System.Drawing.Size(70, 27)
        Me.BtnBackupFolderSelector.TabIndex = 4
        Me.BtnBackupFolderSelector.Text = "選択"
        Me.BtnBackupFolderSelector.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Button1.Font = New System.Drawing.Font("Meiryo UI", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Button1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(70, Byte), Integer), CType(CType(70, Byte), Integer), CType(CType(70, Byte), Integer))
        Me.Button1.Location = New System.Drawing.Point(701, 153)
        Me.Button1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(100, 32)
        Me.Button1.TabIndex = 5
        Me.Button1.Text = "閉じる"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Meiryo UI", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(70, Byte), Integer), CType(CType(70, Byte), Integer), CType(CType(70, Byte), Integer))
        Me.Label3.Location = New System.Drawing.Point(13, 22)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(559, 19)
        Me.Label3.TabIndex = 7
        Me.Label3.Text = "対象フォルダに存在するバックアップファイルを元に、出力フォルダにSharedDataを作成します。"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Location = New System.Drawing.Point(17, 4)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(784, 57)
        Me.GroupBox1.TabIndex = 9
        Me.GroupBox1.TabStop = False
        '
        'BtnOutputFolderSelector
        '
        Me.BtnOutputFolderSelector.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.BtnOutputFolderSelector.Font = New System.Drawing.Font("Meiryo UI", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.BtnOutputFolderSelector.ForeColor = System.Drawing.Color.FromArgb(CType(CType(70, Byte), Integer), CType(CType(70, Byte), Integer), CType(CType(70, Byte), Integer))
        Me.BtnOutputFolderSelector.Location = New System.Drawing.Point(731, 107)
        Me.BtnOutputFolderSelector.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.BtnOutputFolderSelector.Name = "BtnOutputFolderSelector"
        Me.BtnOutputFolderSelector.Size = New System.Drawing.Size(70, 27)
        Me.BtnOutputFolderSelector.TabIndex = 12
        Me.BtnOutputFolderSelector.Text = "選択"
        Me.BtnOutputFolderSelector.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Meiryo UI", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label5.ForeColor = System.Drawing.Color.FromArgb(CType(CType(70, Byte), Integer), CType(CType(70, Byte), Integer), CType(CType(70, Byte), Integer))
        Me.Label5.Location = New System.Drawing.Point(13, 111)
        Me.Label5.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(82, 19)
        Me.Label5.TabIndex = 11
        Me.Label5.Text = "出力フォルダ"
        '
        'TxtOutputFolderPath
        '
        Me.TxtOutputFolderPath.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TxtOutputFolderPath.Font = New System.Drawing.Font("Meiryo UI", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.TxtOutputFolderPath.Location = New System.Drawing.Point(103, 108)
        Me.TxtOutputFolderPath.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TxtOutputFolderPath.Name = "TxtOutputFolderPath"
        Me.TxtOutputFolderPath.Size = New System.Drawing.Size(620, 26)
        Me.TxtOutputFolderPath.TabIndex = 10
        '
        'BackgroundWorker1
        '
        '
        'ProgressBar1
        '
        Me.ProgressBar1.BackColor = System.Drawing.SystemColors.Window
        Me.ProgressBar1.Location = New System.Drawing.Point(46, 13)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(176, 22)
        Me.ProgressBar1.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.ProgressBar1.TabIndex = 14
        '
        'CheckBox1
        '
        Me.CheckBox1.AutoSize = True
        Me.CheckBox1.Location = New System.Drawing.Point(104, 153)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(280, 23)
        Me.CheckBox1.TabIndex = 15
        Me.CheckBox1.Text = "対象フォルダ内にSharedDataを出力する"
        Me.CheckBox1.UseVisualStyleBackColor = True
        '
        'PnlProgress
        '
        Me.PnlProgress.BackColor = System.Drawing.Color.FromArgb(CType(CType(250, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.PnlProgress.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PnlProgress.Controls.Add(Me.LblPercentage)
        Me.PnlProgress.Controls.Add(Me.ProgressBar1)
        Me.PnlProgress.Location = New System.Drawing.Point(280, 59)
        Me.PnlProgress.Name = "PnlProgress"
        Me.PnlProgress.Size = New System.Drawing.Size(270, 59)
        Me.PnlProgress.TabIndex = 16
        Me.PnlProgress.Visible = False
        '
        'LblPercentage
        '
        Me.LblPercentage.Font = New System.Drawing.Font("Meiryo UI", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.LblPercentage.ForeColor = System.Drawing.Color.FromArgb(CType(CType(70, Byte), Integer), CType(CType(70, Byte), Integer), CType(CType(70, Byte), Integer))
        Me.LblPercentage.Location = New System.Drawing.Point(95, 35)
        Me.LblPercentage.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LblPercentage.Name = "LblPercentage"
        Me.LblPercentage.Size = New System.Drawing.Size(65, 19)
        Me.LblPercentage.TabIndex = 15
        Me.LblPercentage.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'CheckBox2
        '
        Me.CheckBox2.AutoSize = True
        Me.CheckBox2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CheckBox2.Location = New System.Drawing.Point(30, 28)
        Me.CheckBox2.Name = "CheckBox2"
        Me.CheckBox2.Size = New System.Drawing.Size(155, 23)
        Me.CheckBox2.TabIndex = 17
        Me.CheckBox2.Text = "マスタ設定を復元する"
        Me.CheckBox2.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Label4)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.CheckBox2)
        Me.Panel1.Location = New System.Drawing.Point(96, 175)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(358, 50)
        Me.Panel1.TabIndex = 18
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(26, 4)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(69, 19)
        Me.Label4.TabIndex = 19
        Me.Label4.Text = "詳細設定"
        '
        'Label1
        '
        Me.Label1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label1.Font = New System.Drawing.Font("Meiryo UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label1.Location = New System.Drawing.Point(6, 6)
        Me.Label1.Margin = New System.Windows.Forms.Padding(0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(17, 17)
        Me.Label1.TabIndex = 18
        Me.Label1.Text = "＋"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'MaintenanceForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 19.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(823, 205)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.PnlProgress)
        Me.Controls.Add(Me.CheckBox1)
        Me.Controls.Add(Me.BtnOutputFolderSelector)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.TxtOutputFolderPath)
        Me.Controls.Add(Me.BtnExecute)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.BtnBackupFolderSelector)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.TxtBackupFolderPath)
        Me.Font = New System.Drawing.Font("Meiryo UI", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Name = "MaintenanceForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "SMILE PLUS 前年度データ集約ツール"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.PnlProgress.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents TxtBackupFolderPath As TextBox
    Friend WithEvents BtnExecute As Button
    Friend WithEvents Label2 As Label
    Friend WithEvents BtnBackupFolderSelector As Button
    Friend WithEvents Button1 As Button
    Friend WithEvents Label3 As Label
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents BtnOutputFolderSelector As Button
    Friend WithEvents Label5 As Label
    Friend WithEvents TxtOutputFolderPath As TextBox
    Friend WithEvents BackgroundWorker1 As System.ComponentModel.BackgroundWorker
    Friend WithEvents ProgressBar1 As ProgressBar
    Friend WithEvents CheckBox1 As CheckBox
    Friend WithEvents PnlProgress As Panel
    Friend WithEvents LblPercentage As Label
    Friend WithEvents CheckBox2 As CheckBox
    Friend WithEvents Panel1 As Panel
    Friend WithEvents Label4 As Label
    Friend WithEvents Label1 As Label
End Class
