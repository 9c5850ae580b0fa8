Imports System.Reflection

''' <summary>
''' Answers the modal windows that a click opens, as a user would: the archive dialog gets a path
''' and a password and its OPEN button, a folder dialog gets a folder and OK, a message box is read
''' and answered Yes or OK, or No where it starts with Refuse. Mono keeps its dialogs among
''' Application.OpenForms.
''' </summary>
Friend Class ModalAnswers

    Public ArchivePath As String
    Public Password As String
    Public Folder As String
    Public Refuse As String
    Public ReadOnly Messages As New List(Of String)

    Public Sub Click(button As Button)
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick, AddressOf Answer
        timer.Start()
        button.PerformClick()
        timer.Stop()
        timer.Dispose()
    End Sub

    Private Sub Answer(sender As Object, e As EventArgs)
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToArray()
            Dim manager = TryCast(f, BunkerManagerForm)
            If manager IsNot Nothing Then
                manager.cmdArchOpen.PerformClick()
                manager.txtPwd.Text = Password
                manager.txtArcFileName.Text = ArchivePath
                manager.cmdOpenArchFName.PerformClick()
            ElseIf f.GetType().Name = "MessageBoxForm" Then
                Messages.Add(CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
                f.DialogResult = If(Refuse IsNot Nothing AndAlso Messages.Last().StartsWith(Refuse), DialogResult.No, If(Messages.Last().EndsWith("?"), DialogResult.Yes, DialogResult.OK))
            ElseIf f.GetType().Name = "DialogForm" Then
                Dim folderDialog = TryCast(f.GetType().GetField("owner", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f), FolderBrowserDialog)
                folderDialog.SelectedPath = Folder
                f.DialogResult = DialogResult.OK
            End If
        Next
    End Sub

End Class
