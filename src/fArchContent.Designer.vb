<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fArchContent
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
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

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New ComponentModel.Container()
        Dim resources As ComponentModel.ComponentResourceManager = New ComponentModel.ComponentResourceManager(GetType(fArchContent))
        Panel1 = New Panel()
        cmdInfo = New Button()
        chkOnTop = New CheckBox()
        lblStatus = New Label()
        pgbPartialFile = New ProgressBar()
        pgbTotalFile = New ProgressBar()
        lblInfo = New Label()
        cmdSearch = New Button()
        Label1 = New Label()
        txtSearch = New TextBox()
        panCmd = New Panel()
        cmdStopProc = New Button()
        cmdDefrag = New Button()
        cmdExtractSel = New Button()
        cmdExit = New Button()
        cmdAddFiles = New Button()
        cmdDelSel = New Button()
        SplitContainer1 = New SplitContainer()
        chkTvSelected = New CheckBox()
        tvArch = New TreeView()
        ImageList1 = New ImageList(components)
        chkLvwSelected = New CheckBox()
        lvArch = New ListView()
        cmdArchOpt = New Button()
        Panel1.SuspendLayout()
        panCmd.SuspendLayout()
        CType(SplitContainer1, ComponentModel.ISupportInitialize).BeginInit()
        SplitContainer1.Panel1.SuspendLayout()
        SplitContainer1.Panel2.SuspendLayout()
        SplitContainer1.SuspendLayout()
        SuspendLayout()
        ' 
        ' Panel1
        ' 
        Panel1.Controls.Add(cmdInfo)
        Panel1.Controls.Add(chkOnTop)
        Panel1.Controls.Add(lblStatus)
        Panel1.Controls.Add(pgbPartialFile)
        Panel1.Controls.Add(pgbTotalFile)
        Panel1.Controls.Add(lblInfo)
        Panel1.Controls.Add(cmdSearch)
        Panel1.Controls.Add(Label1)
        Panel1.Controls.Add(txtSearch)
        Panel1.Location = New Point(53, 4)
        Panel1.Name = "Panel1"
        Panel1.Size = New Size(632, 42)
        Panel1.TabIndex = 1
        ' 
        ' cmdInfo
        ' 
        cmdInfo.Font = New Font("Segoe UI", 9F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        cmdInfo.Image = CType(resources.GetObject("cmdInfo.Image"), Image)
        cmdInfo.Location = New Point(608, -1)
        cmdInfo.Name = "cmdInfo"
        cmdInfo.Size = New Size(24, 24)
        cmdInfo.TabIndex = 9
        cmdInfo.UseVisualStyleBackColor = True
        ' 
        ' chkOnTop
        ' 
        chkOnTop.AutoSize = True
        chkOnTop.Font = New Font("Segoe UI", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        chkOnTop.Location = New Point(3, 22)
        chkOnTop.Name = "chkOnTop"
        chkOnTop.Size = New Size(66, 17)
        chkOnTop.TabIndex = 7
        chkOnTop.Text = "ON TOP"
        chkOnTop.UseVisualStyleBackColor = True
        ' 
        ' lblStatus
        ' 
        lblStatus.Font = New Font("Segoe UI", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        lblStatus.Location = New Point(261, 27)
        lblStatus.Name = "lblStatus"
        lblStatus.Size = New Size(40, 13)
        lblStatus.TabIndex = 6
        lblStatus.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' pgbPartialFile
        ' 
        pgbPartialFile.Location = New Point(390, 29)
        pgbPartialFile.Name = "pgbPartialFile"
        pgbPartialFile.Size = New Size(81, 10)
        pgbPartialFile.TabIndex = 5
        pgbPartialFile.Visible = False
        ' 
        ' pgbTotalFile
        ' 
        pgbTotalFile.Location = New Point(303, 29)
        pgbTotalFile.Name = "pgbTotalFile"
        pgbTotalFile.Size = New Size(81, 10)
        pgbTotalFile.TabIndex = 4
        pgbTotalFile.Visible = False
        ' 
        ' lblInfo
        ' 
        lblInfo.Font = New Font("Courier New", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        lblInfo.Location = New Point(303, 1)
        lblInfo.Name = "lblInfo"
        lblInfo.Size = New Size(326, 28)
        lblInfo.TabIndex = 3
        lblInfo.Text = "INFO:"
        ' 
        ' cmdSearch
        ' 
        cmdSearch.Image = CType(resources.GetObject("cmdSearch.Image"), Image)
        cmdSearch.Location = New Point(265, 2)
        cmdSearch.Name = "cmdSearch"
        cmdSearch.Size = New Size(23, 23)
        cmdSearch.TabIndex = 2
        cmdSearch.UseVisualStyleBackColor = True
        ' 
        ' Label1
        ' 
        Label1.Font = New Font("Segoe UI", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        Label1.Location = New Point(3, 5)
        Label1.Name = "Label1"
        Label1.Size = New Size(57, 16)
        Label1.TabIndex = 1
        Label1.Text = "SEARCH:"
        ' 
        ' txtSearch
        ' 
        txtSearch.Location = New Point(72, 2)
        txtSearch.Name = "txtSearch"
        txtSearch.Size = New Size(187, 23)
        txtSearch.TabIndex = 0
        ' 
        ' panCmd
        ' 
        panCmd.Controls.Add(cmdStopProc)
        panCmd.Controls.Add(cmdDefrag)
        panCmd.Controls.Add(cmdExtractSel)
        panCmd.Controls.Add(cmdExit)
        panCmd.Controls.Add(cmdAddFiles)
        panCmd.Controls.Add(cmdDelSel)
        panCmd.Location = New Point(7, 296)
        panCmd.Name = "panCmd"
        panCmd.Size = New Size(608, 68)
        panCmd.TabIndex = 3
        ' 
        ' cmdStopProc
        ' 
        cmdStopProc.Image = CType(resources.GetObject("cmdStopProc.Image"), Image)
        cmdStopProc.Location = New Point(263, 3)
        cmdStopProc.Name = "cmdStopProc"
        cmdStopProc.Size = New Size(62, 62)
        cmdStopProc.TabIndex = 9
        cmdStopProc.UseVisualStyleBackColor = True
        ' 
        ' cmdDefrag
        ' 
        cmdDefrag.Image = CType(resources.GetObject("cmdDefrag.Image"), Image)
        cmdDefrag.Location = New Point(198, 3)
        cmdDefrag.Name = "cmdDefrag"
        cmdDefrag.Size = New Size(62, 62)
        cmdDefrag.TabIndex = 7
        cmdDefrag.UseVisualStyleBackColor = True
        ' 
        ' cmdExtractSel
        ' 
        cmdExtractSel.BackColor = SystemColors.Control
        cmdExtractSel.Image = CType(resources.GetObject("cmdExtractSel.Image"), Image)
        cmdExtractSel.Location = New Point(68, 3)
        cmdExtractSel.Margin = New Padding(3, 2, 3, 2)
        cmdExtractSel.Name = "cmdExtractSel"
        cmdExtractSel.Size = New Size(62, 62)
        cmdExtractSel.TabIndex = 6
        cmdExtractSel.UseVisualStyleBackColor = False
        ' 
        ' cmdExit
        ' 
        cmdExit.Image = CType(resources.GetObject("cmdExit.Image"), Image)
        cmdExit.Location = New Point(512, 3)
        cmdExit.Name = "cmdExit"
        cmdExit.Size = New Size(62, 62)
        cmdExit.TabIndex = 5
        cmdExit.UseVisualStyleBackColor = True
        ' 
        ' cmdAddFiles
        ' 
        cmdAddFiles.BackColor = SystemColors.Control
        cmdAddFiles.Image = CType(resources.GetObject("cmdAddFiles.Image"), Image)
        cmdAddFiles.Location = New Point(3, 3)
        cmdAddFiles.Name = "cmdAddFiles"
        cmdAddFiles.Size = New Size(62, 62)
        cmdAddFiles.TabIndex = 0
        cmdAddFiles.UseVisualStyleBackColor = False
        ' 
        ' cmdDelSel
        ' 
        cmdDelSel.Image = CType(resources.GetObject("cmdDelSel.Image"), Image)
        cmdDelSel.Location = New Point(133, 3)
        cmdDelSel.Name = "cmdDelSel"
        cmdDelSel.Size = New Size(62, 62)
        cmdDelSel.TabIndex = 4
        cmdDelSel.UseVisualStyleBackColor = True
        ' 
        ' SplitContainer1
        ' 
        SplitContainer1.Location = New Point(7, 52)
        SplitContainer1.Name = "SplitContainer1"
        ' 
        ' SplitContainer1.Panel1
        ' 
        SplitContainer1.Panel1.AccessibleName = ""
        SplitContainer1.Panel1.Controls.Add(chkTvSelected)
        SplitContainer1.Panel1.Controls.Add(tvArch)
        ' 
        ' SplitContainer1.Panel2
        ' 
        SplitContainer1.Panel2.Controls.Add(chkLvwSelected)
        SplitContainer1.Panel2.Controls.Add(lvArch)
        SplitContainer1.Size = New Size(678, 238)
        SplitContainer1.SplitterDistance = 224
        SplitContainer1.SplitterWidth = 8
        SplitContainer1.TabIndex = 4
        ' 
        ' chkTvSelected
        ' 
        chkTvSelected.AutoSize = True
        chkTvSelected.Location = New Point(5, 3)
        chkTvSelected.Name = "chkTvSelected"
        chkTvSelected.Size = New Size(115, 19)
        chkTvSelected.TabIndex = 6
        chkTvSelected.Text = "SELECT FOLDERS"
        chkTvSelected.UseVisualStyleBackColor = True
        ' 
        ' tvArch
        ' 
        tvArch.ImageIndex = 0
        tvArch.ImageList = ImageList1
        tvArch.Location = New Point(3, 28)
        tvArch.Name = "tvArch"
        tvArch.SelectedImageIndex = 0
        tvArch.Size = New Size(199, 207)
        tvArch.TabIndex = 5
        ' 
        ' ImageList1
        ' 
        ImageList1.ColorDepth = ColorDepth.Depth32Bit
        ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), ImageListStreamer)
        ImageList1.TransparentColor = Color.Transparent
        ImageList1.Images.SetKeyName(0, "fclosed")
        ImageList1.Images.SetKeyName(1, "fopen")
        ImageList1.Images.SetKeyName(2, "bunker")
        ' 
        ' chkLvwSelected
        ' 
        chkLvwSelected.AutoSize = True
        chkLvwSelected.Location = New Point(3, 4)
        chkLvwSelected.Name = "chkLvwSelected"
        chkLvwSelected.Size = New Size(94, 19)
        chkLvwSelected.TabIndex = 2
        chkLvwSelected.Text = "SELECT FILES"
        chkLvwSelected.UseVisualStyleBackColor = True
        ' 
        ' lvArch
        ' 
        lvArch.Location = New Point(3, 29)
        lvArch.Name = "lvArch"
        lvArch.Size = New Size(339, 206)
        lvArch.TabIndex = 1
        lvArch.UseCompatibleStateImageBehavior = False
        ' 
        ' cmdArchOpt
        ' 
        cmdArchOpt.Image = My.Resources.Resources.CRIMSON
        cmdArchOpt.Location = New Point(7, 3)
        cmdArchOpt.Name = "cmdArchOpt"
        cmdArchOpt.Size = New Size(40, 43)
        cmdArchOpt.TabIndex = 5
        cmdArchOpt.UseVisualStyleBackColor = True
        ' 
        ' fArchContent
        ' 
        AutoScaleDimensions = New SizeF(7F, 15F)
        AutoScaleMode = AutoScaleMode.Font
        ClientSize = New Size(687, 365)
        Controls.Add(cmdArchOpt)
        Controls.Add(SplitContainer1)
        Controls.Add(panCmd)
        Controls.Add(Panel1)
        Icon = CType(resources.GetObject("$this.Icon"), Icon)
        KeyPreview = True
        Name = "fArchContent"
        StartPosition = FormStartPosition.CenterScreen
        Text = "fArchContent"
        Panel1.ResumeLayout(False)
        Panel1.PerformLayout()
        panCmd.ResumeLayout(False)
        SplitContainer1.Panel1.ResumeLayout(False)
        SplitContainer1.Panel1.PerformLayout()
        SplitContainer1.Panel2.ResumeLayout(False)
        SplitContainer1.Panel2.PerformLayout()
        CType(SplitContainer1, ComponentModel.ISupportInitialize).EndInit()
        SplitContainer1.ResumeLayout(False)
        ResumeLayout(False)
    End Sub
    Friend WithEvents Panel1 As Panel
    Friend WithEvents cmdSearch As Button
    Friend WithEvents Label1 As Label
    Friend WithEvents txtSearch As TextBox
    Friend WithEvents panCmd As Panel
    Friend WithEvents cmdAddFiles As Button
    Friend WithEvents cmdDelSel As Button
    Friend WithEvents cmdExit As Button
    Friend WithEvents SplitContainer1 As SplitContainer
    Friend WithEvents tvArch As TreeView
    Friend WithEvents lvArch As ListView
    Friend WithEvents chkTvSelected As CheckBox
    Friend WithEvents chkLvwSelected As CheckBox
    Friend WithEvents cmdExtractSel As Button
    Friend WithEvents lblInfo As Label
    Friend WithEvents cmdArchOpt As Button
    Friend WithEvents cmdDefrag As Button
    Friend WithEvents pgbPartialFile As ProgressBar
    Friend WithEvents pgbTotalFile As ProgressBar
    Friend WithEvents lblStatus As Label
    Friend WithEvents ImageList1 As ImageList
    Friend WithEvents chkOnTop As CheckBox
    Friend WithEvents cmdStopProc As Button
    Friend WithEvents cmdInfo As Button
End Class
