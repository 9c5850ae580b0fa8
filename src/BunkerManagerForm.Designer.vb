<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BunkerManagerForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(BunkerManagerForm))
        cmdArchNew = New Button
        cmdArchOpen = New Button
        panArchNew = New Panel
        Label5 = New Label
        cmbArchSize = New ComboBox
        chkObfuscate = New CheckBox
        Label4 = New Label
        txtArchName = New TextBox
        txtArchPath = New TextBox
        cmdArchCreate = New Button
        cmdPathArc = New Button
        Label3 = New Label
        panPassword = New Panel
        lblPwdConf = New Label
        Label1 = New Label
        txtPwdConf = New TextBox
        txtPwd = New TextBox
        panArchOpen = New Panel
        cmdOpenArchFName = New Button
        cmdArkFilename = New Button
        txtArcFileName = New TextBox
        Label6 = New Label
        lblInfo = New Label
        cmdCancel = New Button
        panArchNew.SuspendLayout()
        panPassword.SuspendLayout()
        panArchOpen.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdArchNew
        '
        cmdArchNew.Image = CType(resources.GetObject("cmdArchNew.Image"), Image)
        cmdArchNew.ImageAlign = ContentAlignment.MiddleLeft
        cmdArchNew.Location = New Point(2, 2)
        cmdArchNew.Name = "cmdArchNew"
        cmdArchNew.Size = New Size(132, 31)
        cmdArchNew.TabIndex = 0
        cmdArchNew.Text = "NEW ARCHIVE"
        cmdArchNew.TextAlign = ContentAlignment.MiddleRight
        cmdArchNew.UseVisualStyleBackColor = True
        '
        'cmdArchOpen
        '
        cmdArchOpen.Image = CType(resources.GetObject("cmdArchOpen.Image"), Image)
        cmdArchOpen.ImageAlign = ContentAlignment.MiddleLeft
        cmdArchOpen.Location = New Point(3, 39)
        cmdArchOpen.Name = "cmdArchOpen"
        cmdArchOpen.Size = New Size(132, 31)
        cmdArchOpen.TabIndex = 1
        cmdArchOpen.Text = "OPEN ARCHIVE"
        cmdArchOpen.TextAlign = ContentAlignment.MiddleRight
        cmdArchOpen.UseVisualStyleBackColor = True
        '
        'panArchNew
        '
        panArchNew.Controls.Add(Label5)
        panArchNew.Controls.Add(cmbArchSize)
        panArchNew.Controls.Add(chkObfuscate)
        panArchNew.Controls.Add(Label4)
        panArchNew.Controls.Add(txtArchName)
        panArchNew.Controls.Add(txtArchPath)
        panArchNew.Controls.Add(cmdArchCreate)
        panArchNew.Controls.Add(cmdPathArc)
        panArchNew.Controls.Add(Label3)
        panArchNew.Location = New Point(141, 49)
        panArchNew.Name = "panArchNew"
        panArchNew.Size = New Size(339, 153)
        panArchNew.TabIndex = 3
        panArchNew.Visible = False
        '
        'Label5
        '
        Label5.Location = New Point(164, 1)
        Label5.Name = "Label5"
        Label5.Size = New Size(154, 12)
        Label5.TabIndex = 12
        Label5.Text = "SIZE"
        '
        'cmbArchSize
        '
        cmbArchSize.DropDownStyle = ComboBoxStyle.DropDownList
        cmbArchSize.FormattingEnabled = True
        cmbArchSize.Location = New Point(164, 16)
        cmbArchSize.Name = "cmbArchSize"
        cmbArchSize.Size = New Size(154, 23)
        cmbArchSize.TabIndex = 11
        '
        'chkObfuscate
        '
        chkObfuscate.AutoSize = True
        chkObfuscate.Location = New Point(69, 93)
        chkObfuscate.Name = "chkObfuscate"
        chkObfuscate.Size = New Size(194, 19)
        chkObfuscate.TabIndex = 10
        chkObfuscate.Text = "OBFUSCATE (max security level)"
        chkObfuscate.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Label4.Location = New Point(4, 2)
        Label4.Name = "Label4"
        Label4.Size = New Size(154, 12)
        Label4.TabIndex = 9
        Label4.Text = "ARCHIVE NAME"
        '
        'txtArchName
        '
        txtArchName.Location = New Point(4, 17)
        txtArchName.Name = "txtArchName"
        txtArchName.Size = New Size(154, 23)
        txtArchName.TabIndex = 8
        '
        'txtArchPath
        '
        txtArchPath.Location = New Point(3, 64)
        txtArchPath.Name = "txtArchPath"
        txtArchPath.Size = New Size(315, 23)
        txtArchPath.TabIndex = 4
        '
        'cmdArchCreate
        '
        cmdArchCreate.Image = CType(resources.GetObject("cmdArchCreate.Image"), Image)
        cmdArchCreate.ImageAlign = ContentAlignment.MiddleLeft
        cmdArchCreate.Location = New Point(123, 118)
        cmdArchCreate.Name = "cmdArchCreate"
        cmdArchCreate.Size = New Size(79, 32)
        cmdArchCreate.TabIndex = 7
        cmdArchCreate.Text = "CREATE"
        cmdArchCreate.TextAlign = ContentAlignment.MiddleRight
        cmdArchCreate.UseVisualStyleBackColor = True
        '
        'cmdPathArc
        '
        cmdPathArc.Image = CType(resources.GetObject("cmdPathArc.Image"), Image)
        cmdPathArc.Location = New Point(316, 64)
        cmdPathArc.Name = "cmdPathArc"
        cmdPathArc.Size = New Size(23, 23)
        cmdPathArc.TabIndex = 6
        cmdPathArc.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Label3.Location = New Point(3, 48)
        Label3.Name = "Label3"
        Label3.Size = New Size(315, 12)
        Label3.TabIndex = 5
        Label3.Text = "ARCHIVE PATH"
        '
        'panPassword
        '
        panPassword.Controls.Add(lblPwdConf)
        panPassword.Controls.Add(Label1)
        panPassword.Controls.Add(txtPwdConf)
        panPassword.Controls.Add(txtPwd)
        panPassword.Location = New Point(142, 2)
        panPassword.Name = "panPassword"
        panPassword.Size = New Size(338, 41)
        panPassword.TabIndex = 5
        '
        'lblPwdConf
        '
        lblPwdConf.Location = New Point(163, 0)
        lblPwdConf.Name = "lblPwdConf"
        lblPwdConf.Size = New Size(154, 13)
        lblPwdConf.TabIndex = 7
        lblPwdConf.Text = "PASSWORD CONFIRM"
        '
        'Label1
        '
        Label1.Location = New Point(3, 0)
        Label1.Name = "Label1"
        Label1.Size = New Size(154, 13)
        Label1.TabIndex = 6
        Label1.Text = "PASSWORD"
        '
        'txtPwdConf
        '
        txtPwdConf.Location = New Point(163, 16)
        txtPwdConf.Name = "txtPwdConf"
        txtPwdConf.PasswordChar = "*"c
        txtPwdConf.Size = New Size(154, 23)
        txtPwdConf.TabIndex = 5
        '
        'txtPwd
        '
        txtPwd.Location = New Point(3, 16)
        txtPwd.Name = "txtPwd"
        txtPwd.PasswordChar = "*"c
        txtPwd.Size = New Size(154, 23)
        txtPwd.TabIndex = 4
        '
        'panArchOpen
        '
        panArchOpen.Controls.Add(cmdOpenArchFName)
        panArchOpen.Controls.Add(cmdArkFilename)
        panArchOpen.Controls.Add(txtArcFileName)
        panArchOpen.Controls.Add(Label6)
        panArchOpen.Location = New Point(141, 208)
        panArchOpen.Name = "panArchOpen"
        panArchOpen.Size = New Size(339, 86)
        panArchOpen.TabIndex = 6
        '
        'cmdOpenArchFName
        '
        cmdOpenArchFName.Image = CType(resources.GetObject("cmdOpenArchFName.Image"), Image)
        cmdOpenArchFName.ImageAlign = ContentAlignment.MiddleLeft
        cmdOpenArchFName.Location = New Point(123, 47)
        cmdOpenArchFName.Name = "cmdOpenArchFName"
        cmdOpenArchFName.Size = New Size(79, 32)
        cmdOpenArchFName.TabIndex = 9
        cmdOpenArchFName.Text = "OPEN"
        cmdOpenArchFName.TextAlign = ContentAlignment.MiddleRight
        cmdOpenArchFName.UseVisualStyleBackColor = True
        '
        'cmdArkFilename
        '
        cmdArkFilename.Image = CType(resources.GetObject("cmdArkFilename.Image"), Image)
        cmdArkFilename.Location = New Point(316, 18)
        cmdArkFilename.Name = "cmdArkFilename"
        cmdArkFilename.Size = New Size(23, 23)
        cmdArkFilename.TabIndex = 8
        cmdArkFilename.UseVisualStyleBackColor = True
        '
        'txtArcFileName
        '
        txtArcFileName.Location = New Point(3, 18)
        txtArcFileName.Name = "txtArcFileName"
        txtArcFileName.Size = New Size(315, 23)
        txtArcFileName.TabIndex = 6
        '
        'Label6
        '
        Label6.Location = New Point(3, 2)
        Label6.Name = "Label6"
        Label6.Size = New Size(315, 13)
        Label6.TabIndex = 7
        Label6.Text = "ARCHIVE PATH"
        '
        'lblInfo
        '
        lblInfo.Location = New Point(3, 110)
        lblInfo.Name = "lblInfo"
        lblInfo.Size = New Size(131, 66)
        lblInfo.TabIndex = 9
        '
        'cmdCancel
        '
        cmdCancel.Image = CType(resources.GetObject("cmdCancel.Image"), Image)
        cmdCancel.ImageAlign = ContentAlignment.MiddleLeft
        cmdCancel.Location = New Point(3, 76)
        cmdCancel.Name = "cmdCancel"
        cmdCancel.Size = New Size(131, 31)
        cmdCancel.TabIndex = 10
        cmdCancel.Text = "CANCEL"
        cmdCancel.UseVisualStyleBackColor = True
        '
        'BunkerManagerForm
        '
        AutoScaleDimensions = New SizeF(7.0!, 15.0!)
        AutoScaleMode = AutoScaleMode.Font
        BackColor = Color.LightGray
        ClientSize = New Size(480, 202)
        Controls.Add(cmdCancel)
        Controls.Add(lblInfo)
        Controls.Add(panArchOpen)
        Controls.Add(panPassword)
        Controls.Add(panArchNew)
        Controls.Add(cmdArchOpen)
        Controls.Add(cmdArchNew)
        FormBorderStyle = FormBorderStyle.FixedToolWindow
        Icon = CType(resources.GetObject("$this.Icon"), Icon)
        MaximizeBox = False
        Name = "BunkerManagerForm"
        StartPosition = FormStartPosition.CenterParent
        Text = "File bunker manager"
        panArchNew.ResumeLayout(False)
        panArchNew.PerformLayout()
        panPassword.ResumeLayout(False)
        panPassword.PerformLayout()
        panArchOpen.ResumeLayout(False)
        panArchOpen.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents cmdArchNew As Button
    Friend WithEvents cmdArchOpen As Button
    Friend WithEvents panArchNew As Panel
    Friend WithEvents cmdPathArc As Button
    Friend WithEvents Label3 As Label
    Friend WithEvents txtArchPath As TextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents txtArchName As TextBox
    Friend WithEvents cmdArchCreate As Button
    Friend WithEvents chkObfuscate As CheckBox
    Friend WithEvents Label5 As Label
    Friend WithEvents cmbArchSize As ComboBox
    Friend WithEvents panPassword As Panel
    Friend WithEvents lblPwdConf As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents txtPwdConf As TextBox
    Friend WithEvents txtPwd As TextBox
    Friend WithEvents panArchOpen As Panel
    Friend WithEvents cmdOpenArchFName As Button
    Friend WithEvents cmdArkFilename As Button
    Friend WithEvents txtArcFileName As TextBox
    Friend WithEvents Label6 As Label
    Friend WithEvents lblInfo As Label
    Friend WithEvents cmdCancel As Button
End Class
