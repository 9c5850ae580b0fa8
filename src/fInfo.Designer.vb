<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class fInfo
  Inherits System.Windows.Forms.Form

  'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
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

  'Richiesto da Progettazione Windows Form
  Private components As System.ComponentModel.IContainer

  ' NOTA: la procedura che segue è richiesta da Progettazione Windows Form
  ' Può essere modificata in Progettazione Windows Form.  
  ' Non modificarla mediante l'editor del codice.
  <System.Diagnostics.DebuggerStepThrough()>
  Private Sub InitializeComponent()
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(fInfo))
    Me.Label1 = New System.Windows.Forms.Label()
    Me.Panel1 = New System.Windows.Forms.Panel()
    Me.Label4 = New System.Windows.Forms.Label()
    Me.cmdDonate = New System.Windows.Forms.Button()
    Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
    Me.Label3 = New System.Windows.Forms.Label()
    Me.Label2 = New System.Windows.Forms.Label()
    Me.lblLicense = New System.Windows.Forms.Button()
    Me.lblHowTo = New System.Windows.Forms.Button()
    Me.lblWebSite = New System.Windows.Forms.Label()
    Me.Panel1.SuspendLayout()
    Me.SuspendLayout()
    '
    'Label1
    '
    Me.Label1.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.Label1.Location = New System.Drawing.Point(56, 9)
    Me.Label1.Name = "Label1"
    Me.Label1.Size = New System.Drawing.Size(378, 22)
    Me.Label1.TabIndex = 0
    Me.Label1.Text = "Welcome to FILE BUNKER"
    Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
    '
    'Panel1
    '
    Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
    Me.Panel1.Controls.Add(Me.Label4)
    Me.Panel1.Controls.Add(Me.cmdDonate)
    Me.Panel1.Controls.Add(Me.LinkLabel1)
    Me.Panel1.Controls.Add(Me.Label3)
    Me.Panel1.Controls.Add(Me.Label2)
    Me.Panel1.Location = New System.Drawing.Point(12, 38)
    Me.Panel1.Name = "Panel1"
    Me.Panel1.Size = New System.Drawing.Size(461, 137)
    Me.Panel1.TabIndex = 1
    '
    'Label4
    '
    Me.Label4.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.Label4.ForeColor = System.Drawing.Color.Red
    Me.Label4.Location = New System.Drawing.Point(24, 74)
    Me.Label4.Name = "Label4"
    Me.Label4.Size = New System.Drawing.Size(296, 25)
    Me.Label4.TabIndex = 6
    Me.Label4.Text = "Consider a paypal donation =>"
    Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
    '
    'cmdDonate
    '
    Me.cmdDonate.BackColor = System.Drawing.Color.White
    Me.cmdDonate.Image = CType(resources.GetObject("cmdDonate.Image"), System.Drawing.Image)
    Me.cmdDonate.Location = New System.Drawing.Point(326, 13)
    Me.cmdDonate.Name = "cmdDonate"
    Me.cmdDonate.Size = New System.Drawing.Size(113, 109)
    Me.cmdDonate.TabIndex = 5
    Me.cmdDonate.UseVisualStyleBackColor = False
    '
    'LinkLabel1
    '
    Me.LinkLabel1.AutoSize = True
    Me.LinkLabel1.Location = New System.Drawing.Point(15, 107)
    Me.LinkLabel1.Name = "LinkLabel1"
    Me.LinkLabel1.Size = New System.Drawing.Size(181, 15)
    Me.LinkLabel1.TabIndex = 4
    Me.LinkLabel1.TabStop = True
    Me.LinkLabel1.Text = "Programmed by John Doe"
    Me.LinkLabel1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
    '
    'Label3
    '
    Me.Label3.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.Label3.Location = New System.Drawing.Point(15, 35)
    Me.Label3.Name = "Label3"
    Me.Label3.Size = New System.Drawing.Size(296, 38)
    Me.Label3.TabIndex = 2
    Me.Label3.Text = "If you enjoy the program, please send in a donation to help support further devel" & "opment"
    Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
    '
    'Label2
    '
    Me.Label2.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.Label2.Location = New System.Drawing.Point(15, 13)
    Me.Label2.Name = "Label2"
    Me.Label2.Size = New System.Drawing.Size(378, 22)
    Me.Label2.TabIndex = 1
    Me.Label2.Text = "FILE BUNKER is a free software"
    Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
    '
    'lblLicense
    '
    Me.lblLicense.BackColor = System.Drawing.Color.White
    Me.lblLicense.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold)
    Me.lblLicense.Location = New System.Drawing.Point(12, 206)
    Me.lblLicense.Name = "lblLicense"
    Me.lblLicense.Size = New System.Drawing.Size(164, 35)
    Me.lblLicense.TabIndex = 2
    Me.lblLicense.Text = "LICENSE"
    Me.lblLicense.UseVisualStyleBackColor = False
    '
    'lblHowTo
    '
    Me.lblHowTo.BackColor = System.Drawing.Color.White
    Me.lblHowTo.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold)
    Me.lblHowTo.Location = New System.Drawing.Point(12, 227)
    Me.lblHowTo.Name = "lblHowTo"
    Me.lblHowTo.Size = New System.Drawing.Size(164, 36)
    Me.lblHowTo.TabIndex = 3
    Me.lblHowTo.Text = "HOW TO"
    Me.lblHowTo.UseVisualStyleBackColor = False
    Me.lblHowTo.Visible = False
    '
    'lblWebSite
    '
    Me.lblWebSite.Image = CType(resources.GetObject("lblWebSite.Image"), System.Drawing.Image)
    Me.lblWebSite.Location = New System.Drawing.Point(259, 186)
    Me.lblWebSite.Name = "lblWebSite"
    Me.lblWebSite.Size = New System.Drawing.Size(214, 80)
    Me.lblWebSite.TabIndex = 4
    '
    'fInfo
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.ClientSize = New System.Drawing.Size(486, 275)
    Me.Controls.Add(Me.lblWebSite)
    Me.Controls.Add(Me.lblHowTo)
    Me.Controls.Add(Me.lblLicense)
    Me.Controls.Add(Me.Panel1)
    Me.Controls.Add(Me.Label1)
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
    Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
    Me.Name = "fInfo"
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
    Me.Text = "INFO"
    Me.Panel1.ResumeLayout(False)
    Me.Panel1.PerformLayout()
    Me.ResumeLayout(False)

  End Sub
  Friend WithEvents Label1 As Label
  Friend WithEvents Panel1 As Panel
  Friend WithEvents Label2 As Label
  Friend WithEvents Label3 As Label
  Friend WithEvents LinkLabel1 As LinkLabel
  Friend WithEvents cmdDonate As Button
  Friend WithEvents lblLicense As Button
  Friend WithEvents lblHowTo As Button
  Friend WithEvents lblWebSite As Label
  Friend WithEvents Label4 As Label

End Class
