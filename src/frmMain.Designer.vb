<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.lblReader = New System.Windows.Forms.Label()
        Me.cboReader = New System.Windows.Forms.ComboBox()
        Me.lblPort = New System.Windows.Forms.Label()
        Me.nudPort = New System.Windows.Forms.NumericUpDown()
        Me.chkPhoto = New System.Windows.Forms.CheckBox()
        Me.btnOpen = New System.Windows.Forms.Button()
        Me.btnRead = New System.Windows.Forms.Button()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.txtCard = New System.Windows.Forms.TextBox()
        Me.picPhoto = New System.Windows.Forms.PictureBox()
        Me.lblStatus = New System.Windows.Forms.Label()
        CType(Me.nudPort, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picPhoto, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblReader
        '
        Me.lblReader.AutoSize = True
        Me.lblReader.Location = New System.Drawing.Point(12, 15)
        Me.lblReader.Name = "lblReader"
        Me.lblReader.Text = "读卡器："
        '
        'cboReader
        '
        Me.cboReader.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboReader.Items.AddRange(New Object() {"HX", "JL", "PT", "SS002U"})
        Me.cboReader.Location = New System.Drawing.Point(75, 12)
        Me.cboReader.Name = "cboReader"
        Me.cboReader.Size = New System.Drawing.Size(90, 21)
        Me.cboReader.TabIndex = 0
        '
        'lblPort
        '
        Me.lblPort.AutoSize = True
        Me.lblPort.Location = New System.Drawing.Point(180, 15)
        Me.lblPort.Name = "lblPort"
        Me.lblPort.Text = "端口："
        '
        'nudPort
        '
        Me.nudPort.Location = New System.Drawing.Point(230, 12)
        Me.nudPort.Maximum = New Decimal(New Integer() {9999, 0, 0, 0})
        Me.nudPort.Name = "nudPort"
        Me.nudPort.Size = New System.Drawing.Size(70, 20)
        Me.nudPort.TabIndex = 1
        Me.nudPort.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'chkPhoto
        '
        Me.chkPhoto.AutoSize = True
        Me.chkPhoto.Checked = True
        Me.chkPhoto.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkPhoto.Location = New System.Drawing.Point(315, 13)
        Me.chkPhoto.Name = "chkPhoto"
        Me.chkPhoto.TabIndex = 2
        Me.chkPhoto.Text = "读取相片"
        '
        'btnOpen
        '
        Me.btnOpen.Location = New System.Drawing.Point(12, 45)
        Me.btnOpen.Name = "btnOpen"
        Me.btnOpen.Size = New System.Drawing.Size(80, 25)
        Me.btnOpen.TabIndex = 3
        Me.btnOpen.Text = "打开"
        '
        'btnRead
        '
        Me.btnRead.Location = New System.Drawing.Point(100, 45)
        Me.btnRead.Name = "btnRead"
        Me.btnRead.Size = New System.Drawing.Size(80, 25)
        Me.btnRead.TabIndex = 4
        Me.btnRead.Text = "读卡"
        '
        'btnClose
        '
        Me.btnClose.Location = New System.Drawing.Point(188, 45)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(80, 25)
        Me.btnClose.TabIndex = 5
        Me.btnClose.Text = "关闭"
        '
        'txtCard
        '
        Me.txtCard.Location = New System.Drawing.Point(12, 80)
        Me.txtCard.Multiline = True
        Me.txtCard.Name = "txtCard"
        Me.txtCard.ReadOnly = True
        Me.txtCard.Size = New System.Drawing.Size(340, 200)
        Me.txtCard.TabIndex = 6
        '
        'picPhoto
        '
        Me.picPhoto.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.picPhoto.Location = New System.Drawing.Point(362, 80)
        Me.picPhoto.Name = "picPhoto"
        Me.picPhoto.Size = New System.Drawing.Size(102, 126)
        Me.picPhoto.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        '
        'lblStatus
        '
        Me.lblStatus.AutoSize = True
        Me.lblStatus.Location = New System.Drawing.Point(12, 290)
        Me.lblStatus.Name = "lblStatus"
        '
        'frmMain
        '
        Me.ClientSize = New System.Drawing.Size(476, 315)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblReader, Me.cboReader, Me.lblPort, Me.nudPort, Me.chkPhoto, Me.btnOpen, Me.btnRead, Me.btnClose, Me.txtCard, Me.picPhoto, Me.lblStatus})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "frmMain"
        Me.Text = "身份证读卡"
        CType(Me.nudPort, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picPhoto, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lblReader As System.Windows.Forms.Label
    Friend WithEvents cboReader As System.Windows.Forms.ComboBox
    Friend WithEvents lblPort As System.Windows.Forms.Label
    Friend WithEvents nudPort As System.Windows.Forms.NumericUpDown
    Friend WithEvents chkPhoto As System.Windows.Forms.CheckBox
    Friend WithEvents btnOpen As System.Windows.Forms.Button
    Friend WithEvents btnRead As System.Windows.Forms.Button
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents txtCard As System.Windows.Forms.TextBox
    Friend WithEvents picPhoto As System.Windows.Forms.PictureBox
    Friend WithEvents lblStatus As System.Windows.Forms.Label
End Class
