Imports System.IO
Imports Xunit

' The forms and the container's message pumping share one display: one test at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' fArchContent on an archive holding top/in/a.txt, top/in/sub/b.txt, top/inside.txt (stored under
''' their full paths, as the file dialog gives them) and r.txt at the root, opened through its archive
''' button.
''' </summary>
Public Class ArchContentTests
    Implements IDisposable

    ''' <summary>
    ''' Each test instance gets its own folder under the temp path, named from a fresh GUID, so
    ''' tests never share files; Dispose deletes it with everything in it.
    ''' </summary>
    Private ReadOnly _dir As String = Path.Combine(Path.GetTempPath(), "fbkr-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly _archive As String = Path.Combine(_dir, "box.fbkr")
    Private ReadOnly _form As New fArchContent()
    ''' <summary>
    ''' ModalAnswers stands in for the user at each modal window. Its archive path and password
    ''' match the archive the constructor builds, so a test only changes Password to check a
    ''' refusal.
    ''' </summary>
    Private ReadOnly _answers As New ModalAnswers With {.ArchivePath = _archive, .Password = "secret"}

    Public Sub New()
        Directory.CreateDirectory(Path.Combine(_dir, "top", "in", "sub"))
        File.WriteAllText(Path.Combine(_dir, "top", "in", "a.txt"), "a")
        File.WriteAllText(Path.Combine(_dir, "top", "in", "sub", "b.txt"), "b")
        File.WriteAllText(Path.Combine(_dir, "top", "inside.txt"), "i")
        File.WriteAllText(Path.Combine(_dir, "r.txt"), "r")
        Dim c As New EncryptedContainer()
        ' The archive is built and closed here before the form ever sees it. The form must
        ' therefore open it from disk through its archive button, with the password.
        c.CreateContainer(_archive, 2 * 1024 * 1024, "secret", 8388608, False)
        ' The three files under "top" are stored under their full paths, while r.txt gets the bare
        ' name "r.txt". That is why r.txt is listed at the tree's root node and not under the temp
        ' folder's path.
        c.AddFileAndFolders(Path.Combine(_dir, "top"))
        c.AddFile(Path.Combine(_dir, "r.txt"), "r.txt")
        ' Update comes before CloseContainer. ContainerTests reports a failed Update as an error
        ' saving the archive header, so this is the step that records the added entries for a
        ' later open.
        c.Update()
        c.CloseContainer()
        _form.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _form.Close()
        Directory.Delete(_dir, True)
    End Sub

    ''' <summary> The folder node reached from the tree's first root by the folder names of path. </summary>
    Private Function NodeAt(path As String) As TreeNode
        ' The path is split on "/" with empty parts dropped, so "" returns the root node itself.
        ' An absolute Unix path such as the temp folder's walks one child per folder name. Single
        ' throws, and so fails the test, when a name is missing or appears twice among the
        ' children.
        Dim node As TreeNode = _form.tvArch.Nodes(0)
        For Each part As String In path.Split({"/"c}, StringSplitOptions.RemoveEmptyEntries)
            node = node.Nodes.Cast(Of TreeNode)().Single(Function(n) n.Text = part)
        Next
        Return node
    End Function

    Private Function Listed() As String()
        ' Item texts come back in list order, so the assertions check the exact names and their
        ' order.
        Return _form.lvArch.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text).ToArray()
    End Function

    <Fact>
    Public Sub ArchiveButtonOpensAndTreeNestsFolders()
        ' With the wrong password, the message box text is recorded by ModalAnswers. The add
        ' button stays disabled, which shows that nothing was opened.
        _answers.Password = "wrong"
        _answers.Click(_form.cmdArchOpt)
        Assert.Equal({"Decryption failed: wrong password or corrupted archive header."}, _answers.Messages)
        Assert.False(_form.cmdAddFiles.Enabled)

        _answers.Password = "secret"
        _answers.Click(_form.cmdArchOpt)
        Assert.True(_form.Enabled)
        Assert.True(_form.cmdAddFiles.Enabled)
        Assert.Equal("box.fbkr", _form.tvArch.Nodes(0).Text)
        ' A folder node lists only the files directly in it: top/in shows a.txt but not b.txt from
        ' its subfolder.
        _form.tvArch.SelectedNode = NodeAt(_dir & "/top/in")
        Assert.Equal({"a.txt"}, Listed())
        _form.tvArch.SelectedNode = NodeAt(_dir & "/top/in/sub")
        Assert.Equal({"b.txt"}, Listed())
        _form.tvArch.SelectedNode = NodeAt("")
        Assert.Equal({"r.txt"}, Listed())
    End Sub

    <Fact>
    Public Sub ArchiveDialogMasksBothPasswords()
        Using manager As New BunkerManagerForm()
            Assert.NotEqual(ControlChars.NullChar, manager.txtPwd.PasswordChar)
            Assert.NotEqual(ControlChars.NullChar, manager.txtPwdConf.PasswordChar)
        End Using
    End Sub

    <Fact>
    Public Sub SearchRebuildsTheMatchesFolders()
        _answers.Click(_form.cmdArchOpt)
        ' The upper-case query still finds b.txt. The rebuilt tree has a "Search results" root but
        ' keeps the matches' folder chain, so NodeAt resolves the same path as before. An empty
        ' query brings back the archive tree.
        _form.txtSearch.Text = "B.TXT"
        _form.cmdSearch.PerformClick()
        Assert.Equal("Search results", _form.tvArch.Nodes(0).Text)
        Assert.Equal("sub", NodeAt(_dir & "/top/in/sub").Text)
        Assert.Equal({"b.txt"}, Listed())
        _form.txtSearch.Text = ""
        _form.cmdSearch.PerformClick()
        Assert.Equal("box.fbkr", _form.tvArch.Nodes(0).Text)
    End Sub

    <Fact>
    Public Sub SelectFoldersExtractsTheTickedNodesFiles()
        _answers.Click(_form.cmdArchOpt)
        _answers.Folder = Path.Combine(_dir, "out")
        ' Nothing is ticked yet, so extraction stops at the "no files selected" message.
        _answers.Click(_form.cmdExtractSel)
        Assert.Equal("No files have been selected.", _answers.Messages.Last())

        _form.chkTvSelected.Checked = True
        ' Ticking a folder also ticks its subfolders, so only a.txt and b.txt are extracted.
        ' inside.txt, which sits one level up, is not.
        NodeAt(_dir & "/top/in").Checked = True
        Assert.True(NodeAt(_dir & "/top/in/sub").Checked)
        _answers.Click(_form.cmdExtractSel)
        Assert.Equal("Extraction complete!", _answers.Messages.Last())
        Dim extracted As String() = Directory.GetFiles(_answers.Folder, "*", SearchOption.AllDirectories)
        Assert.Equal({"a.txt", "b.txt"}, extracted.Select(Function(f) Path.GetFileName(f)).OrderBy(Function(n) n))
        ' Extracted files keep their stored full paths below the chosen folder. The leading "/" is
        ' trimmed because Path.Combine would otherwise treat the part as rooted and drop the
        ' output folder.
        Assert.Equal("b", File.ReadAllText(Path.Combine(_answers.Folder, _dir.TrimStart("/"c), "top", "in", "sub", "b.txt")))
    End Sub

    <Fact>
    Public Sub DecliningTheRootDeletesNothing()
        _answers.Click(_form.cmdArchOpt)
        _form.chkTvSelected.Checked = True
        NodeAt("").Checked = True
        ' Refuse makes ModalAnswers answer No to the message that starts with this text. The
        ' nested node still being present shows that nothing was removed.
        _answers.Refuse = "You selected the root"
        _answers.Click(_form.cmdDelSel)
        Assert.StartsWith(_answers.Refuse, _answers.Messages.Last())
        Assert.Equal("sub", NodeAt(_dir & "/top/in/sub").Text)
    End Sub

End Class
