Public Class BunkerManagerForm
    ' FORM PUBLIC PARAMETETRS
    Public arch_file_name As String
    Public arch_file_password As String

    ' FORM PRIVATE PARAMETETRS
    Private WithEvents _bunker As EncryptedContainer

    ' EVENTI

    ' EVENT: MENU BUTTON CLICK TO LOAD THE FORMS "CREATE ARCHIVE"
    Private Sub cmdArchNew_Click(sender As Object, e As EventArgs) Handles cmdArchNew.Click
        panArchNew.Visible = True
        panPassword.Visible = True
        panArchOpen.Visible = False
        txtPwdConf.Visible = True
        lblPwdConf.Visible = True
    End Sub

    ' EVENT: CLICK ON THE FOOLDER BUTTON TO SHOW THE EPLORER FOR THE ARCH TARGET 
    Private Sub cmdPathArc_Click(sender As Object, e As EventArgs) Handles cmdPathArc.Click
        Try
            ' Destination folder selection
            Dim folderDialog As New FolderBrowserDialog()
            folderDialog.Description = "Select the archive folder"
            folderDialog.ShowNewFolderButton = True

            If folderDialog.ShowDialog() = DialogResult.OK Then
                Dim archPath As String = folderDialog.SelectedPath
                txtArchPath.Text = archPath
            End If
        Catch ex As Exception
            MessageBox.Show("Errore durante la selezione della cartella: " & ex.Message, "Errore", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ' EVENT: CLICK CREATE ARCHIVE BUTTON
    Private Sub cmdArchCreate_Click(sender As Object, e As EventArgs) Handles cmdArchCreate.Click
        Try
            ' VERIFICA INPUT TXT CODE NAME AND PATH
            If String.IsNullOrWhiteSpace(txtArchPath.Text) Then
                MSG_EXCLAMATION("Select a destination folder.")
                Exit Sub
            End If

            If String.IsNullOrWhiteSpace(txtArchName.Text) Then
                MSG_EXCLAMATION("Archive name is empty.")
                Exit Sub
            End If

            ' VERIFICA COMBO SELECTION ARCHIVE SIZE 
            If cmbArchSize.SelectedItem Is Nothing Then
                MSG_EXCLAMATION("Select archive size")
                Exit Sub
            End If

            ' VERIFICA PASSWORD
            If String.IsNullOrWhiteSpace(txtPwd.Text) Then
                MSG_EXCLAMATION("Insert a valid password!")
                Exit Sub
            End If
            If txtPwd.Text <> txtPwdConf.Text Then
                MSG_EXCLAMATION("Confirmation password is not correct.")
                Exit Sub
            End If

            ' VERIFICA SE L'ARCHIVIO ESISTE E CHIEDI CONFERMA OVERWRITE
            Dim bunkerName As String = IO.Path.Combine(txtArchPath.Text, txtArchName.Text & ".fbkr")
            ' Overwriting proceeds only after explicit confirmation. A No answer leaves the form
            ' enabled and unchanged.
            If IO.File.Exists(bunkerName) Then
                Dim ris As Boolean = MSG_QUESTION("The archive file already exits. Do you want over write it?")
                If Not ris Then
                    Exit Sub
                End If
            End If

            ' AVVIA IL PROCESSO DI CREAZIONE ARCHIVIO
            Me.Enabled = False

            ' Parsing bunker size
            Dim bunkerSize As Long
            ' SelectedItem is an anonymous-type object, so .Value is resolved by late binding at
            ' run time. This needs Option Strict Off and fails if the item shape in
            ' LoadArchiveSizes changes.
            bunkerSize = cmbArchSize.SelectedItem.Value

            ' CREA ISTANZA CLASSI PER CREAZIONE ARCHIVIO

            _bunker = New EncryptedContainer
            _bunker.CreateContainer(bunkerName, bunkerSize, txtPwd.Text, 8388608, chkObfuscate.Checked)
            _bunker.CloseContainer()
            _bunker = Nothing

            ' salva i nomi
            arch_file_name = IO.Path.Combine(txtArchPath.Text, txtArchName.Text & ".fbkr")
            arch_file_password = txtPwd.Text

            ' Setting DialogResult ends the dialog and re-enables the owner, while the instance
            ' stays alive and the caller can still read arch_file_name and arch_file_password.
            Me.DialogResult = DialogResult.OK
        Catch ex As Exception
            ' The form is re-enabled only on failure, so the user can correct the input and retry.
            Me.Enabled = True
            MessageBox.Show("Errore durante la creazione archivio: " & ex.Message, "Errore", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try


    End Sub

    ' CARICAMENTO FORM
    Private Sub BunkerManagerForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        setParams()
    End Sub

    ' FUNCTIONS

    ' imposta i paramentri del form all'avvio
    Private Sub setParams()
        ' The designer places panArchOpen at 208, below the 202-pixel client area. Moving it to
        ' panArchNew.Top makes both panels share one slot, with only one visible at a time.
        panArchOpen.Top = panArchNew.Top ' allineo nella giusta posizione i pannelli 
        LoadArchiveSizes()

        ' PRESENTAZIONE DEFAULT DEL FORM
        panArchNew.Visible = True
        panPassword.Visible = True
        panArchOpen.Visible = False
        txtPwdConf.Visible = True
        lblPwdConf.Visible = True
    End Sub

    ' Funzione per le varie dimensioni dichiarate dell'archivio
    Private Sub LoadArchiveSizes()
        Try
            ' Pulisce la combo esistente
            cmbArchSize.Items.Clear()

            ' Aggiungi le dimensioni in Byte e il formato umano
            cmbArchSize.Items.Add(New With {.Text = "100 MB", .Value = 104857600L})
            cmbArchSize.Items.Add(New With {.Text = "500 MB", .Value = 524288000L})
            cmbArchSize.Items.Add(New With {.Text = "1 GB", .Value = 1073741824L})
            ' From 2 GB up the values exceed Integer.MaxValue, so the L suffix is required. Sizes
            ' are binary multiples, for example 100 MB = 100 × 1,048,576 = 104,857,600 bytes.
            cmbArchSize.Items.Add(New With {.Text = "2 GB", .Value = 2147483648L})
            cmbArchSize.Items.Add(New With {.Text = "4 GB", .Value = 4294967296L})
            cmbArchSize.Items.Add(New With {.Text = "8 GB", .Value = 8589934592L})
            cmbArchSize.Items.Add(New With {.Text = "16 GB", .Value = 17179869184L})
            cmbArchSize.Items.Add(New With {.Text = "32 GB", .Value = 34359738368L})
            cmbArchSize.Items.Add(New With {.Text = "64 GB", .Value = 68719476736L})
            cmbArchSize.Items.Add(New With {.Text = "128 GB", .Value = 137438953472L})

            ' Configura il DataMember per la visualizzazione
            cmbArchSize.DisplayMember = "Text"
            cmbArchSize.ValueMember = "Value"

            ' Seleziona il primo elemento
            If cmbArchSize.Items.Count > 0 Then
                ' Preselecting 100 MB means the empty-selection check in cmdArchCreate_Click only
                ' triggers if loading the list failed.
                cmbArchSize.SelectedIndex = 0
            End If

        Catch ex As Exception
            MessageBox.Show("Errore durante il caricamento delle dimensioni archivio: " & ex.Message, "Errore", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub



    ' EVENT: CLICK OPEN BUTTON 
    Private Sub cmdArchOpen_Click(sender As Object, e As EventArgs) Handles cmdArchOpen.Click
        ' Opening needs only one password, so the confirmation field is hidden.
        txtPwdConf.Visible = False
        lblPwdConf.Visible = False
        panPassword.Visible = True
        panArchNew.Visible = False
        panArchOpen.Visible = True
    End Sub

    ' EVENT: CLICK ON OPEN EXPLORER FOR THE ARCHNAME
    Private Sub cmdArkFilename_Click(sender As Object, e As EventArgs) Handles cmdArkFilename.Click
        ' The dialog is declared outside the Try so the Finally block can dispose it even if setup
        ' throws.
        Dim openFileDialog As OpenFileDialog = Nothing
        Try
            openFileDialog = New OpenFileDialog()
            openFileDialog.Title = "Seleziona un archivio FileBunker"
            openFileDialog.Filter = "FileBunker Archives (*.fbkr)|*.fbkr|Tutti i file (*.*)|*.*"
            openFileDialog.CheckFileExists = True
            openFileDialog.Multiselect = False

            If openFileDialog.ShowDialog() = DialogResult.OK Then
                txtArcFileName.Text = openFileDialog.FileName
            End If

        Catch ex As Exception
            MessageBox.Show("Errore durante la selezione del file: " & ex.Message, "Errore", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If openFileDialog IsNot Nothing Then
                Try
                    openFileDialog.Dispose()
                Catch
                End Try
                openFileDialog = Nothing
            End If
        End Try
    End Sub

    ' EVENT: CLICK OPEN ARCHIVE BUTTON AND SET CLASS PARAMETERS
    Private Sub cmdOpenArchFName_Click(sender As Object, e As EventArgs) Handles cmdOpenArchFName.Click
        ' Only the file's existence is checked here. The password is passed back unverified and
        ' may be empty.
        If txtArcFileName.Text <> "" AndAlso IO.File.Exists(txtArcFileName.Text) Then
            arch_file_name = txtArcFileName.Text
            arch_file_password = txtPwd.Text
            Me.DialogResult = DialogResult.OK
        End If
    End Sub

    Private Sub cmdArchConnect_Click(sender As Object, e As EventArgs)
        panPassword.Visible = True
        panArchNew.Visible = False
        panArchOpen.Visible = True
        txtPwdConf.Visible = False
        lblPwdConf.Visible = False
    End Sub

    Private Sub _bunker_ArchStatus(percent As Decimal, op As String) Handles _bunker.ArchStatus
        ' Convert.ToInt32 on a Decimal rounds half to even, so 12.5 shows as 12 and 13.5 as 14.
        lblInfo.Text = op & ": " & Convert.ToInt32(percent) & " %"
    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        ' Empty strings tell the caller that nothing was chosen.
        arch_file_name = ""
        arch_file_password = ""
        Me.DialogResult = DialogResult.Cancel
    End Sub
End Class
