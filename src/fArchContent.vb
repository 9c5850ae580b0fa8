Imports FileBunker.mFunctions
Imports System.IO
Imports System.IO.Path
Imports System.ComponentModel

Public Class fArchContent

    Public arch_file_name As String
    Public arch_file_password As String

    ''' <summary>
    ''' lockControls treats every value other than e_stand_by and e_arch_closed the same way.
    ''' </summary>
    Private Enum e_process_tp
        e_add_files = 1
        e_add_folder = 2
        e_extract_files = 3
        e_delete_files = 4
        e_defrag = 5
        e_stand_by = 6
        e_drag_drop_add = 7
        e_arch_closed = 8
    End Enum

    ''' <summary>
    ''' Snapshot from the last LoadTreeView. The list view, the search and tree extraction read this
    ''' list rather than the container, so each change must be followed by LoadTreeView before
    ''' LoadListView. It is Nothing until the first load.
    ''' </summary>
    Private _allEntries As List(Of ContainerFileInfo)
    Private WithEvents _bunker As EncryptedContainer
    ''' <summary>
    ''' Set only by DefragBunker and kept after it ends. CloseArchive closes it and deletes the
    ''' .defrag.fbkr file; File.Delete does nothing when a successful defrag has already moved that
    ''' file away.
    ''' </summary>
    Private WithEvents _bunker_temp As EncryptedContainer

    Private Sub fArchContent_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        setParams()
    End Sub

    Private Sub setParams()

        Me.Text = app_name

        _bunker = New EncryptedContainer

        LoadExtensionIcons()

        setTreeView()
        setLstView()
        setSplitter()

        InitDragDrop()  ' < Enable dray & drop

        ResizeControls()
        setToolTipText()
        ' Leaves only the archive button usable until an archive is opened.
        lockControls(e_process_tp.e_arch_closed)

    End Sub

    Private Sub setToolTipText()

        mFunctions.ToolTipText(cmdAddFiles, "Add files to archive")
        mFunctions.ToolTipText(cmdExtractSel, "Extract selected files")
        mFunctions.ToolTipText(cmdDelSel, "Delete selected files")
        mFunctions.ToolTipText(cmdDefrag, "Defrag archive")
        mFunctions.ToolTipText(cmdStopProc, "Stop process")
        mFunctions.ToolTipText(cmdExit, "Close and exit")
        mFunctions.ToolTipText(cmdArchOpt, "Open/Create a bunker archive")

    End Sub

    Private Sub OpenArchive()

        ' In VB, Nothing = "" is True, so unset fields also stop here.
        If arch_file_name = "" Or arch_file_password = "" Then Exit Sub

        ' If an archive is already open, close it
        If _bunker.Status = 1 Then _bunker.CloseContainer()

        ' Status 1 is treated as open and 2 as busy. An open container was already closed above,
        ' so only a busy one blocks the switch.
        If _bunker.Status = 2 Then
            MessageBox.Show("Work in progress...Wait!")
            Exit Sub
        End If

        ' Open archive
        _bunker.OpenContainer(arch_file_name, arch_file_password, 4194304)

        ' Only a successful open turns the icon green and enables the controls; otherwise the form
        ' shows no archive open.
        If _bunker.Status = 1 Then

            ' Change command button icon
            cmdArchOpt.Image = My.Resources.GREEN

            ' Enable the TreeView, ListView, and buttons
            mFunctions.ToolTipText(tvArch, "Drag and drop here!")
            lockControls(e_process_tp.e_stand_by)

        Else

            ' An archive open before was closed above: show none
            cmdArchOpt.Image = My.Resources.CRIMSON
            lockControls(e_process_tp.e_arch_closed)
            tvArch.Nodes.Clear()
            lvArch.Items.Clear()

        End If

    End Sub

    Private Sub LoadArchive()

        If arch_file_name = "" Or arch_file_password = "" Or _bunker.Status <> 1 Then Exit Sub

        ' Load the archive content
        LoadTreeView()

        ' Update the archive info
        UpdateArchiveInfo()

    End Sub

    Private Sub setTreeView()

        Try

            tvArch.Nodes.Clear()
            tvArch.HideSelection = False            ' Keep selection even if focus is lost
            tvArch.FullRowSelect = True             ' Full-row selection
            tvArch.ShowLines = True                 ' Show connecting lines between nodes
            tvArch.ShowRootLines = True             ' Show root lines
            tvArch.ShowPlusMinus = True             ' Show plus/minus to expand/collapse

        Catch ex As Exception
            MessageBox.Show("Error during Treeview initialization: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    Private Sub setLstView()

        Try

            ' Set icon to ListView
            lvArch.SmallImageList = FileIcons

            lvArch.Items.Clear()
            ' Columns are added in the order Name, Size, Dt modify, Path. LoadListView and
            ' ShowSearchResults add SubItems in the same order, so all three must change together.
            lvArch.Columns.Clear()
            lvArch.View = View.Details              ' Detail mode
            lvArch.FullRowSelect = True             ' Full-row selection
            lvArch.GridLines = True                 ' Show row lines

            ' Add columns
            lvArch.Columns.Add("Name", 250, HorizontalAlignment.Left)
            lvArch.Columns.Add("Size", 100, HorizontalAlignment.Right)
            lvArch.Columns.Add("Dt modify", 150, HorizontalAlignment.Left)
            lvArch.Columns.Add("Path", 300, HorizontalAlignment.Left)

        Catch ex As Exception
            MessageBox.Show("Error during ListView initialization: " & ex.Message, "Errore", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    Private Sub LoadTreeView()

        Dim fileList As List(Of ContainerFileInfo) = Nothing

        Try

            ' Get archive file list
            fileList = _bunker.ListFiles()

            ' Save allEntries for ListView
            _allEntries = fileList

            ' Clear TreeView
            tvArch.Nodes.Clear()

            ' Add root node
            Dim rootNode As TreeNode = tvArch.Nodes.Add(Path.GetFileName(_bunker.PathArchive))
            ' An empty Tag marks the archive root. Delete asks a second confirmation for it, and
            ' extraction takes every entry.
            rootNode.Tag = "" ' Logical root
            rootNode.Checked = False
            rootNode.ImageKey = "bunker"
            rootNode.SelectedImageKey = "bunker"
            rootNode.Expand()

            ' Insert folders into TreeView
            For Each entry In fileList

                ' Normalize logical path and split into parts
                Dim logicalDir As String = (Path.GetDirectoryName(NormalizeLogicalPath(entry.Name))) ' Solo cartella
                ' GetDirectoryName gives Nothing for an empty path and "" for a bare file name.
                ' Both mean the file sits at the root. Its separator is put back to "\".
                logicalDir = If(logicalDir, "").Replace(Path.DirectorySeparatorChar, "\"c)

                ' Files in the root need no folder node
                If logicalDir = "" Then Continue For

                ' Root children (top-level folders)
                Dim currentCollection = rootNode
                Dim currentPath As String = ""
                For Each part In logicalDir.Split("\"c)

                    If part.Length = 0 Then Continue For

                    Dim partNode As TreeNode
                    If currentPath.Length = 0 Then
                        currentPath = part
                    Else
                        currentPath &= "\" & part
                    End If

                    ' Search if exists node with Text=part
                    partNode = FindChildNodeByText(currentCollection, part)
                    If partNode Is Nothing Then
                        ' Crea nodo cartella
                        partNode = currentCollection.Nodes.Add(part)
                        ' Tag is the path from the root joined with "\", e.g. "a\b" for folder b
                        ' inside a. LoadListView compares it with each entry's directory.
                        partNode.Tag = currentPath
                        partNode.Checked = False
                        partNode.ImageKey = "fclosed"
                        partNode.SelectedImageKey = "fclosed"
                    End If

                    currentCollection = partNode

                Next

            Next

        Catch ex As Exception
            MessageBox.Show("Error during TreeView loading: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    Private Sub tvArch_AfterSelect(sender As Object, e As TreeViewEventArgs) Handles tvArch.AfterSelect

        Try
            LoadListView()
        Catch ex As Exception
            MessageBox.Show("Error during folder selection: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    Private Sub tvArch_AfterCheck(sender As Object, e As TreeViewEventArgs) Handles tvArch.AfterCheck

        Try
            If e Is Nothing OrElse e.Node Is Nothing Then Exit Sub
            SetChildNodesChecked(e.Node, e.Node.Checked)
        Catch ex As Exception
            MessageBox.Show("Error during node check handling: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Setting Checked on each child raises AfterCheck for it, which recurses again from that
    ''' child.
    ''' </summary>
    Private Sub SetChildNodesChecked(parent As TreeNode, isChecked As Boolean)
        For Each child As TreeNode In parent.Nodes
            child.Checked = isChecked
            If child.Nodes.Count > 0 Then
                SetChildNodesChecked(child, isChecked)
            End If
        Next
    End Sub

    Private Function FindChildNodeByText(parent As TreeNode, name As String) As TreeNode
        Try
            For Each n As TreeNode In parent.Nodes
                If String.Equals(n.Text, name, StringComparison.OrdinalIgnoreCase) Then
                    Return n
                End If
            Next
            Return Nothing
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Turns "/" into "\", then strips any drive or UNC root and leading separators. For example
    ''' "C:/data/a.txt" gives "data\a.txt" and "\x\y.txt" gives "x\y.txt". On an exception the
    ''' partly converted string is returned.
    ''' </summary>
    Private Function NormalizeLogicalPath(s As String) As String

        Try
            If String.IsNullOrEmpty(s) Then Return ""
            ' Replace the file system root with an empty string
            s = s.Replace("/", "\")
            Dim root As String = Path.GetPathRoot(s)
            If Not String.IsNullOrEmpty(root) AndAlso s.StartsWith(root, StringComparison.OrdinalIgnoreCase) Then
                s = s.Substring(root.Length)
            End If
            ' Remove logical leading separators
            While s.StartsWith("\")
                s = s.Substring(1)
            End While
            Return s
        Catch
            Return s
        End Try

    End Function

    Private Sub LoadListView()

        Dim folderPath As String = ""
        Dim item As ListViewItem = Nothing

        Try

            ' Clear ListView content
            lvArch.BeginUpdate()
            lvArch.Items.Clear()

            ' Check if the selected node is valid
            If tvArch.SelectedNode Is Nothing OrElse tvArch.SelectedNode.Tag Is Nothing Then
                lvArch.EndUpdate()
                Exit Sub
            End If

            ' Get the logical path of the selected node
            folderPath = CStr(tvArch.SelectedNode.Tag)
            If folderPath Is Nothing Then folderPath = ""

            ' Insert files of the selected node
            For Each entry In _allEntries

                ' Normalize logical path and split into parts
                Dim normalized As String = NormalizeLogicalPath(entry.Name)
                Dim entryDir As String = (Path.GetDirectoryName(normalized)) ' Solo cartella

                ' GetDirectoryName gives Nothing here for root files, and "" stands in for it so
                ' they compare equal to an empty Tag. The first branch also needs the node text to
                ' equal the archive file name. The "Search results" node also has Tag "", so it
                ' fails that test, and the ElseIf then lists the root files with an empty Path
                ' column. Its separator is put back to "\", as in the node Tags.
                entryDir = If(entryDir, "").Replace(Path.DirectorySeparatorChar, "\"c)

                ' If the folder is empty, add the file to the root node
                If folderPath = "" _
                        AndAlso (entryDir = "") _
                        AndAlso (tvArch.SelectedNode.Text = Path.GetFileName(_bunker.PathArchive)) Then

                    ' Crea l'elemento ListView
                    item = New ListViewItem(Path.GetFileName(normalized))   ' Nome file senza percorso
                    item.SubItems.Add(FormatFileSize(CULng(entry.Size)))    ' Dimensione del file
                    ' Shown in UTC; no conversion to local time is applied.
                    item.SubItems.Add(entry.ModifiedUtc.ToString("yyyy-MM-dd HH:mm"))   ' Data di modifica
                    ' Root files show the archive file name as their path, as in
                    ' ShowSearchResults.
                    item.SubItems.Add(Path.GetFileName(_bunker.PathArchive))   ' Percorso logico
                    item.Tag = entry  ' Salva ContainerFileInfo nel Tag per eventuali operazioni

                    ' Imposta l'icona per l'elemento
                    Dim iconIndex As Integer = GetIconIndexByExtension(Path.GetExtension(normalized))
                    If iconIndex >= 0 Then item.ImageIndex = iconIndex
                    ' Aggiungi l'elemento alla ListView

                    lvArch.Items.Add(item)

                ElseIf String.Equals(entryDir, folderPath, StringComparison.OrdinalIgnoreCase) Then

                    ' Crea l'elemento ListView
                    item = New ListViewItem(Path.GetFileName(normalized))   ' Nome file senza percorso
                    item.SubItems.Add(FormatFileSize(CULng(entry.Size)))    ' Dimensione del file
                    item.SubItems.Add(entry.ModifiedUtc.ToString("yyyy-MM-dd HH:mm"))   ' Data di modifica
                    item.SubItems.Add(entryDir)   ' Percorso logico
                    item.Tag = entry  ' Salva ContainerFileInfo nel Tag per eventuali operazioni

                    ' Imposta l'icona per l'elemento
                    Dim iconIndex As Integer = GetIconIndexByExtension(Path.GetExtension(normalized))
                    If iconIndex >= 0 Then item.ImageIndex = iconIndex
                    ' Aggiungi l'elemento alla ListView

                    lvArch.Items.Add(item)

                End If

            Next

        Catch ex As Exception
            MessageBox.Show("Error during ListView loading: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Try
                lvArch.EndUpdate()
            Catch
                ' Ignore EndUpdate errors
            End Try
        End Try

    End Sub

    Private Sub lvArch_ItemChecked(sender As Object, e As ItemCheckedEventArgs) Handles lvArch.ItemChecked

        Try

            ' Find the corresponding node in the TreeView
            Dim folderNode As TreeNode = tvArch.SelectedNode

            If folderNode Is Nothing Then Exit Sub

            ' Count the number of checked items in the ListView
            Dim checkedCount As Integer = 0
            Dim totalCount As Integer = lvArch.Items.Count

            For i As Integer = 0 To totalCount - 1
                If lvArch.Items(i).Checked Then checkedCount += 1
            Next

            ' If all items are checked, check the node; otherwise, uncheck it
            If checkedCount = totalCount AndAlso totalCount > 0 Then
                folderNode.Checked = True
            Else
                folderNode.Checked = False
            End If

        Catch ex As Exception
            MessageBox.Show("Error during file check handling: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    Private Function CloseArchive() As Boolean

        ' For example "C:\data\box.fbkr" gives "C:\data\box.defrag.fbkr". DefragBunker builds the
        ' same name, so both must change together.
        Dim tmpArchName As String = ChangeExtension(arch_file_name, ".defrag.fbkr")

        If _bunker_temp IsNot Nothing Then
            _bunker_temp.CloseContainer()
            _bunker_temp = Nothing
            ' Delete the temporary archive file
            System.IO.File.Delete(tmpArchName)
        End If

        ' Change command button icon
        cmdArchOpt.Image = My.Resources.CRIMSON

        ' Disable controls
        mFunctions.ToolTipText(tvArch, "")

        Return True

    End Function

    ''' <summary>
    ''' Temp cleanup runs before the main container is closed and released.
    ''' </summary>
    Private Sub fArchContent_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing

        If CloseArchive() = False Then
            e.Cancel = True
        Else
            _bunker.CloseContainer()
            _bunker = Nothing
        End If

    End Sub

    Private Sub cmdAddFiles_Click(sender As Object, e As EventArgs) Handles cmdAddFiles.Click

        If _bunker.Status <> 1 Then Exit Sub

        ' Add files or folder according to the choice of the user
        Dim msgSel As String = InputBox("DO YOU WANT TO ADD (F)ILES OR (D)IRECTORY?", "Choose (F)ile or (D)irectory", "F")

        ' Reset stop process flag
        _bunker.StopProcess = False

        ' InputBox returns "" on Cancel, which matches neither choice. ToLower also accepts "F"
        ' and "D". Every answer, a cancelled one included, ends in the stand-by state below.
        If msgSel.ToLower() = "f" Then
            lockControls(e_process_tp.e_add_files)
            AddFiles()
        ElseIf msgSel.ToLower() = "d" Then
            lockControls(e_process_tp.e_add_folder)
            AddFolder()
        End If

        lockControls(e_process_tp.e_stand_by)

    End Sub

    Private Sub AddFiles()

        Dim openFileDialog As OpenFileDialog = Nothing

        Try

            ' Check if archive is open
            If _bunker.Status = 0 Then
                MessageBox.Show("To add files, you need to create and open the archive.")
                Exit Sub
            End If

            ' Open file
            openFileDialog = New OpenFileDialog()
            openFileDialog.Title = "Select files"
            openFileDialog.Filter = "Tutti i file (*.*)|*.*"
            openFileDialog.CheckFileExists = True ' file must exist
            openFileDialog.Multiselect = True    ' allow multiple file selection

            ' If the user did not cancel the operation
            If openFileDialog.ShowDialog() = DialogResult.OK Then
                For Each filePath As String In openFileDialog.FileNames
                    Try
                        ' The first failing file stops the loop, but Update below still runs for
                        ' the files added before it.
                        _bunker.AddFile(filePath, filePath)
                    Catch ex As Exception
                        MessageBox.Show("Error adding file " & filePath & ": " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit For
                    End Try
                Next
                ' Confirm the changes to the archive
                _bunker.Update()
                ' Reload TreeView to reflect the new files
                LoadTreeView()
                LoadListView()   ' Refresh ListView after adding files
            End If

        Catch ex As Exception
            MessageBox.Show("An error occurred while selecting the files: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If openFileDialog IsNot Nothing Then
                Try
                    openFileDialog.Dispose()
                Catch
                End Try
                openFileDialog = Nothing
            End If
            ' Update archive info
            UpdateArchiveInfo()
        End Try

    End Sub

    Private Sub AddFolder()

        Dim folderDialog As FolderBrowserDialog = Nothing

        Try
            ' Check if archive is open
            If _bunker.Status = 0 Then
                MessageBox.Show("To add files, you need to create and open the archive.")
                Exit Sub
            End If

            ' Open folder
            folderDialog = New FolderBrowserDialog()
            folderDialog.Description = "Select the folder to add to the archive"
            folderDialog.ShowNewFolderButton = False

            ' If the user did not cancel the operation
            If folderDialog.ShowDialog() = DialogResult.OK Then

                Dim selectedPath As String = folderDialog.SelectedPath  ' Get the selected folder path

                ' Add the selected folder and its content to the archive
                If _bunker IsNot Nothing Then  ' Ensure the archive is open

                    ' Add folder and its content (recursively) to the archive
                    _bunker.AddFileAndFolders(selectedPath)
                    ' Confirm the changes to the archive
                    _bunker.Update()
                    ' Reload TreeView to reflect the new files
                    LoadTreeView()
                    LoadListView()   ' Refresh ListView after adding files

                End If

            End If

        Catch ex As Exception
            MessageBox.Show("Error during folder addition: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If folderDialog IsNot Nothing Then
                Try
                    folderDialog.Dispose()
                Catch
                End Try
                folderDialog = Nothing
            End If
            ' Update archive info
            UpdateArchiveInfo()
        End Try

    End Sub

    Private Sub setSplitter()

        Try
            ' I setup the Splitter to be vertically divided
            SplitContainer1.Dock = DockStyle.None                  ' SplitContainer does not occupy the entire area automatically
            ' Horizontal orientation stacks Panel1 (tree) above Panel2 (list). SplitterDistance is
            ' therefore the tree panel's height, and it replaces the 224 set in the designer.
            SplitContainer1.Orientation = Orientation.Horizontal   ' Splitter horizontal
            SplitContainer1.SplitterDistance = 200                 ' Starting height of the upper panel (you can change it)
            SplitContainer1.IsSplitterFixed = False                ' allow the user to move the split line

            ' I set the panels to not occupy the entire area
            tvArch.Dock = DockStyle.None
            ' With Dock set to None, the tree and the list are sized only by resizeFileBoxes.
            lvArch.Dock = DockStyle.None

        Catch ex As Exception
            MessageBox.Show("Error during Splitter initialization: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    Private Sub ResizeControls()

        ' Align the right edge of the top panel with that of the form
        Panel1.Width = ClientSize.Width - Panel1.Left

        ' Bottom alignment of panels
        panCmd.Top = ClientSize.Height - panCmd.Height

        panCmd.Width = ClientSize.Width - panCmd.Left

        ' Depends on the Panel1.Width set above.
        cmdInfo.Left = Panel1.ClientSize.Width - cmdInfo.Width

        ' Button alignment
        cmdExit.Left = panCmd.ClientSize.Width - cmdExit.Width

        ' Set the width and height of the SplitContainer
        SplitContainer1.Width = ClientSize.Width - SplitContainer1.Left
        ' Uses panCmd.Top, so panCmd must be placed first. With the designer's 687x365 client area
        ' and a panCmd height of 68, panCmd.Top is 297, and the split container, starting at 52,
        ' gets 245.
        SplitContainer1.Height = panCmd.Top - SplitContainer1.Top

        ' Align textbox and label to top right
        lblInfo.Left = Panel1.Width - lblInfo.Width

    End Sub

    Private Sub fArchContent_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        ResizeControls()
    End Sub

    Private Sub cmdSearch_Click(sender As Object, e As EventArgs) Handles cmdSearch.Click

        Dim filter As String = ""
        Dim results As List(Of ContainerFileInfo) = New List(Of ContainerFileInfo)

        Try

            filter = txtSearch.Text.Trim().ToLowerInvariant()

            If filter.Length = 0 Then
                LoadTreeView()
                LoadListView()
                Exit Sub
            End If


            For Each entry In _allEntries
                ' This is a case-insensitive substring match on the whole logical path, so "doc"
                ' also matches every file inside a folder named "docs". An empty box restores the
                ' full tree.
                If NormalizeLogicalPath(entry.Name).ToLowerInvariant().Contains(filter) Then results.Add(entry)
            Next

            ' Mostra i risultati nell'albero
            ShowSearchResults(results)

        Catch ex As Exception
            MessageBox.Show("Error during search: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Rebuilds the tree under a "Search results" node with only the folders of the matches, and
    ''' lists every match at once. These nodes get no ImageKey, so they show the tree's default
    ''' image 0 until expanded or collapsed.
    ''' </summary>
    Private Sub ShowSearchResults(results As List(Of ContainerFileInfo))

        Dim resultsNode As TreeNode = Nothing

        Try
            ' Show results in TreeView and ListView
            tvArch.BeginUpdate()
            lvArch.BeginUpdate()
            tvArch.Nodes.Clear()
            lvArch.Items.Clear()

            ' Add a node for search results
            resultsNode = tvArch.Nodes.Add("Search results")
            ' Tag "" makes this node act like the archive root in DeleteSelectedFiles and
            ' cmdExtractSel. When it is checked they target the whole container, not only the
            ' matching files.
            resultsNode.Tag = ""

            ' Insert matching files
            For Each entry In results

                Dim fullName As String = NormalizeLogicalPath(entry.Name)
                Dim dirName As String = (Path.GetDirectoryName(fullName))   ' Path escluso

                dirName = If(dirName, "").Replace(Path.DirectorySeparatorChar, "\"c)

                ' Insert file in TreeView creating also folders
                Dim currentColl = resultsNode
                If dirName.Length > 0 Then
                    Dim dPath As String = ""
                    For Each part In dirName.Split("\"c)

                        If part.Length = 0 Then Continue For

                        If dPath.Length = 0 Then
                            dPath = part
                        Else
                            dPath &= "\" & part
                        End If

                        Dim pNode As TreeNode = FindChildNodeByText(currentColl, part)

                        If pNode Is Nothing Then
                            pNode = currentColl.Nodes.Add(part)
                            pNode.Tag = dPath
                        End If

                        currentColl = pNode

                    Next

                End If

                ' Insert file into ListView
                Dim iconIndex As Integer = GetIconIndexByExtension(Path.GetExtension(fullName).ToLower())
                Dim item As ListViewItem = New ListViewItem(Path.GetFileName(fullName))
                item.SubItems.Add(FormatFileSize(CULng(entry.Size)))
                item.SubItems.Add(entry.ModifiedUtc.ToString("yyyy-MM-dd HH:mm"))
                item.SubItems.Add(If(dirName = "", Path.GetFileName(_bunker.PathArchive), dirName))
                item.Tag = entry

                If (iconIndex >= 0) Then item.ImageIndex = iconIndex
                lvArch.Items.Add(item)

            Next

            ' Expand search results node
            resultsNode.Expand()

        Catch ex As Exception
            MessageBox.Show("An error occurred while showing results: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Try
                tvArch.EndUpdate()
            Catch
            End Try
            Try
                lvArch.EndUpdate()
            Catch
            End Try
        End Try

    End Sub

    ''' <summary>
    ''' Divides by 1024 until the value is below 1024 or the unit is PB. For example 500 gives "500
    ''' Bytes", 1536 gives "1.5 KB" and 1048576 gives "1 MB". Past PB the number keeps growing, so
    ''' 2^60 bytes is "1024 PB". The "0.##" format drops trailing zeros.
    ''' </summary>
    Public Function FormatFileSize(bytes As ULong) As String

        Try

            ' Array of file size units
            Dim suffixes As String() = {"Bytes", "KB", "MB", "GB", "TB", "PB"}
            Dim i As Integer = 0
            Dim size As Decimal = New Decimal(bytes)

            ' If i have the size in bytes, i don't need to modify it
            While size >= 1024 AndAlso i < suffixes.Length - 1
                size /= 1024
                i += 1
            End While

            ' Return the formatted size in two decimal places
            If i = 0 Then
                Return Convert.ToInt32(size).ToString() & " " & suffixes(i)
            Else
                Return size.ToString("0.##") & " " & suffixes(i)
            End If

        Catch ex As Exception
            ' If an error occurs, return the size in bytes
            Return bytes.ToString() & " Bytes"
        End Try

    End Function

    ''' <summary>
    ''' Called only from the splitter events. The 10 leaves a margin below the checkbox above each
    ''' view.
    ''' </summary>
    Private Sub resizeFileBoxes()

        ' Setup TreeView
        tvArch.Height = SplitContainer1.Panel1.Height - chkTvSelected.Height - 10
        tvArch.Width = SplitContainer1.Panel1.Width - 5

        ' Setup ListView
        lvArch.Height = SplitContainer1.Panel2.Height - chkLvwSelected.Height - 10
        lvArch.Width = SplitContainer1.Panel2.Width - 15

    End Sub

    ''' <summary>
    ''' Tree selection and list selection are exclusive. Checking one box unchecks the other, whose
    ''' CheckedChanged then hides its checkboxes. The checked box decides whether Delete and Extract
    ''' act on folders or on files; with neither checked they act on nothing.
    ''' </summary>
    Private Sub chkTvSelected_CheckedChanged(sender As Object, e As EventArgs) Handles chkTvSelected.CheckedChanged

        If chkTvSelected.Checked Then
            tvArch.CheckBoxes = True
            chkLvwSelected.Checked = False
            lvArch.CheckBoxes = False
        Else
            tvArch.CheckBoxes = False
        End If


    End Sub

    Private Sub chkLvwSelected_CheckedChanged(sender As Object, e As EventArgs) Handles chkLvwSelected.CheckedChanged

        If chkLvwSelected.Checked Then
            lvArch.CheckBoxes = True
            chkTvSelected.Checked = False
            tvArch.CheckBoxes = False
        Else
            lvArch.CheckBoxes = False
        End If

    End Sub

    Private Sub SplitContainer1_SplitterMoved(sender As Object, e As SplitterEventArgs) Handles SplitContainer1.SplitterMoved
        resizeFileBoxes()   ' Call to resize controls when the splitter moves
    End Sub

    Private Sub SplitContainer1_Resize(sender As Object, e As EventArgs) Handles SplitContainer1.Resize
        resizeFileBoxes()   ' Call to resize controls when the splitter is resized
    End Sub

    Private Sub cmdDelSel_Click(sender As Object, e As EventArgs) Handles cmdDelSel.Click

        lockControls(e_process_tp.e_delete_files)
        DeleteSelectedFiles()
        lockControls(e_process_tp.e_stand_by)

    End Sub

    Private Sub DeleteSelectedFiles()

        If _bunker.Status <> 1 Then Exit Sub

        Try

            If chkTvSelected.Checked Then

                Dim checkedNodes As List(Of TreeNode) = New List(Of TreeNode)

                ' Nodes are collected in pre-order, so a checked folder comes before its
                ' subfolders. AfterCheck checks all descendants of a checked node, so they are
                ' usually in the list too.
                For Each n As TreeNode In tvArch.Nodes
                    CollectCheckedNodes(n, checkedNodes)
                Next

                If checkedNodes.Count = 0 Then
                    MSG_INFORMATION("No file selected.")
                    Exit Sub
                End If

                If MSG_QUESTION("WARNING: All folders and files in the selected nodes will be deleted." & vbCrLf & "Do you want to proceed?") Then

                    For Each n As TreeNode In checkedNodes

                        Dim f As String = CStr(n.Tag)

                        ' The root comes first and every other node lies below it, so declining
                        ' this second question deletes nothing.
                        If String.IsNullOrEmpty(f) Then
                            If MSG_QUESTION("You selected the root of the archive." & vbCrLf & "Do you want to delete ALL files and folders in this container?") Then
                                _bunker.DeleteFolder("")
                            Else
                                Exit For
                            End If
                        Else
                            _bunker.DeleteFolder(f)
                        End If

                    Next

                    _bunker.Update()

                    ' Reload TreeView and ListView
                    LoadTreeView()
                    LoadListView()

                End If


            ElseIf chkLvwSelected.Checked Then

                Dim selectedItems As List(Of ContainerFileInfo) = New List(Of ContainerFileInfo)

                For Each itm As ListViewItem In lvArch.Items

                    If itm.Checked AndAlso itm.Tag IsNot Nothing Then
                        selectedItems.Add(CType(itm.Tag, ContainerFileInfo))
                    End If

                Next

                If selectedItems.Count = 0 Then
                    MSG_INFORMATION("No files have been selected.")
                    Exit Sub
                End If

                If MSG_QUESTION("Do you want to delete the selected files?") Then

                    For Each info As ContainerFileInfo In selectedItems
                        ' info.Name is the name as stored in the container, not the normalized
                        ' path shown in the list.
                        _bunker.DeleteFile(info.Name)
                    Next

                    _bunker.Update()

                    LoadTreeView()
                    LoadListView()

                End If

            End If

            ' Also runs when the user declines or when neither selection mode is on.
            UpdateArchiveInfo()

        Catch ex As Exception
            MSG_CRITICAL("An error occurred during deletion: " & ex.Message)
        End Try

    End Sub

    Private Sub CollectCheckedNodes(parent As TreeNode, ByRef result As List(Of TreeNode))

        Try
            If parent.Checked Then result.Add(parent)
            For Each child As TreeNode In parent.Nodes
                CollectCheckedNodes(child, result)
            Next
        Catch
        End Try

    End Sub

    Private Sub cmdExtractSel_Click(sender As Object, e As EventArgs) Handles cmdExtractSel.Click

        Dim fbd As FolderBrowserDialog = Nothing
        Dim destFolder As String = ""
        Dim selectedFiles As List(Of String) = New List(Of String)
        Dim processedFiles As Integer = 0

        Try

            ' Check if the archive is open
            If _bunker.Status <> 1 Then Exit Sub

            ' Reset stop process flag
            _bunker.StopProcess = False

            ' Chiedi all'utente la cartella di destinazione
            fbd = New FolderBrowserDialog()
            fbd.Description = "Choose destination folder"

            ' The destination is asked for before the selection is checked. Cancelling still
            ' passes through the Finally, which restores the stand-by state.
            If fbd.ShowDialog() <> DialogResult.OK Then Exit Sub

            destFolder = fbd.SelectedPath

            If chkTvSelected.Checked Then

                ' Estrarre i nodi selezionati (e i file contenuti nei nodi selezionati)
                Dim checkedNodes As List(Of TreeNode) = New List(Of TreeNode)

                For Each n As TreeNode In tvArch.Nodes
                    CollectCheckedNodes(n, checkedNodes)
                Next

                If checkedNodes.Count = 0 Then
                    MSG_INFORMATION("No node selected.")
                    Exit Sub
                End If

                lockControls(e_process_tp.e_extract_files)

                For Each sn As TreeNode In checkedNodes
                    Dim folderPath As String = CStr(sn.Tag)
                    ' With the root node or the "Search results" node checked, folderPath is ""
                    ' and every entry matches. A folder's path ends with "\", so "Docs" does not
                    ' take the files of "Docs2" or a "Docs.txt" beside it.
                    If folderPath <> "" Then folderPath &= "\"
                    For Each f In _allEntries
                        ' Trova tutti i file nella cartella selezionata
                        If NormalizeLogicalPath(f.Name).StartsWith(folderPath, StringComparison.OrdinalIgnoreCase) Then
                            selectedFiles.Add(f.Name)
                        End If
                    Next
                Next

            ElseIf chkLvwSelected.Checked Then

                ' Estrarre i file selezionati nella ListView
                For Each itm As ListViewItem In lvArch.Items
                    If itm.Checked AndAlso itm.Tag IsNot Nothing Then
                        Dim info As ContainerFileInfo = CType(itm.Tag, ContainerFileInfo)
                        selectedFiles.Add(info.Name)
                    End If
                Next

                If selectedFiles.Count = 0 Then
                    MSG_INFORMATION("No files have been selected.")
                    Exit Sub
                End If

            Else

                ' No file selected
                MSG_INFORMATION("No files have been selected.")
                Exit Sub
            End If

            lockControls(e_process_tp.e_extract_files)

            ' Estrai i file selezionati
            For Each fPath As String In selectedFiles
                ' A failing file is reported and extraction goes on with the next one.
                Try
                    _bunker.ExtractFile(fPath, destFolder)
                    processedFiles += 1
                    ' For example, 3 of 4 files done gives 75.
                    pgbTotalFile.Value = CInt((processedFiles / selectedFiles.Count) * 100)
                Catch ex As Exception
                    MSG_CRITICAL("An error occurred during extraction of " & fPath & ": " & ex.Message)
                End Try
            Next

            MSG_INFORMATION("Extraction complete!")

        Catch ex As Exception
            MSG_CRITICAL("An error occurred during extraction: " & ex.Message)
        Finally

            lockControls(e_process_tp.e_stand_by)

            ' Dypose del FolderBrowserDialog se creato
            If fbd IsNot Nothing Then
                Try
                    fbd.Dispose()
                Catch
                End Try
            End If

        End Try

    End Sub

    ''' <summary>
    ''' Every operation value maps to one busy state in which cmdStopProc is the only enabled
    ''' command. cmdExit, cmdInfo and chkOnTop are never changed here. e_arch_closed differs from
    ''' stand-by in keeping the commands, the search and the tree disabled, leaving only cmdArchOpt
    ''' usable.
    ''' </summary>
    Private Sub lockControls(eProcTp As e_process_tp)

        Select Case eProcTp

            Case e_process_tp.e_add_files, e_process_tp.e_add_folder, e_process_tp.e_extract_files, e_process_tp.e_delete_files, e_process_tp.e_defrag, e_process_tp.e_drag_drop_add
                ' Work in progress...Disable controls
                pgbPartialFile.Visible = True
                pgbTotalFile.Visible = True
                lblStatus.Visible = True
                SplitContainer1.Enabled = False
                cmdArchOpt.Enabled = False
                cmdStopProc.Enabled = True
                cmdSearch.Enabled = False
                cmdAddFiles.Enabled = False
                cmdExtractSel.Enabled = False
                cmdDelSel.Enabled = False
                cmdDefrag.Enabled = False
                txtSearch.Enabled = False
                tvArch.Enabled = False

            Case e_process_tp.e_stand_by

                ' Archive opened...enable controls
                pgbPartialFile.Visible = False
                pgbTotalFile.Visible = False
                lblStatus.Visible = False
                SplitContainer1.Enabled = True
                cmdArchOpt.Enabled = True
                cmdStopProc.Enabled = False
                cmdSearch.Enabled = True
                cmdAddFiles.Enabled = True
                cmdExtractSel.Enabled = True
                cmdDelSel.Enabled = True
                cmdDefrag.Enabled = True
                txtSearch.Enabled = True
                tvArch.Enabled = True

            Case e_process_tp.e_arch_closed

                ' Archive closed...disable controls
                pgbPartialFile.Visible = False
                pgbTotalFile.Visible = False
                lblStatus.Visible = False
                SplitContainer1.Enabled = True
                cmdArchOpt.Enabled = True
                cmdStopProc.Enabled = False
                cmdSearch.Enabled = False
                cmdAddFiles.Enabled = False
                cmdExtractSel.Enabled = False
                cmdDelSel.Enabled = False
                cmdDefrag.Enabled = False
                txtSearch.Enabled = False
                tvArch.Enabled = False


        End Select

    End Sub

    Private Sub UpdateArchiveInfo()

        Try

            ' Get info about archive disk space
            Dim info = _bunker.GetUsageInfo()
            ' Free is shown as Current, the never-used tail plus the Deleted slots; info.Free is
            ' not read.
            Dim spaceTotal As Long = info.Total
            Dim spaceUsed As Long = info.Used
            Dim spaceFree As Long = info.Current
            Dim totalFiles = _bunker.FileCount
            Dim fragm As Double = _bunker.FragmentationPercent

            ' Display information about the archive
            Dim line As String = ""
            line = "Sp. Total: " & FormatFileSize(spaceTotal) & " "
            line += "Used: " & FormatFileSize(spaceUsed) & vbTab
            line += "Free: " & FormatFileSize(spaceFree)

            Dim line2 As String = ""
            line2 = "Total files: " & totalFiles & " "
            line2 += "Defrag: " & fragm.ToString("F2") & " %"

            ' Replaces the designer's Courier New font on every update. The 28-pixel label holds
            ' the two lines below.
            Dim oldFont As Font = lblInfo.Font
            lblInfo.Font = New Font("Consolas", 8)
            oldFont.Dispose()
            lblInfo.Text = line & vbCrLf & line2

        Catch ex As Exception
            lblInfo.Text = "An error occurred while reading the archive information: " & ex.Message
        End Try

    End Sub

    Private Sub cmdDefrag_Click(sender As Object, e As EventArgs) Handles cmdDefrag.Click

        ' Controls are restored below even when DefragBunker returns early because no archive is
        ' open.
        lockControls(e_process_tp.e_defrag)

        ' Reset stop process flag
        _bunker.StopProcess = False

        DefragBunker()

        lockControls(e_process_tp.e_stand_by)

    End Sub

    Private Sub DefragBunker()

        Try

            ' Check if an archive is open
            If _bunker.Status <> 1 Then Exit Sub

            ' Create a temporary archive
            Dim tmpArchName As String = ChangeExtension(arch_file_name, ".defrag.fbkr")


            ' Create new (temp) container with same password and parameters
            Dim archSize As Long = _bunker.TotalSize
            Dim encrypt As Boolean = _bunker.IsObfuscated

            _bunker_temp = New EncryptedContainer()
            _bunker_temp.CreateContainer(tmpArchName, archSize, arch_file_password, 4194304, encrypt)
            ' When ris is False the original file is not touched here and only the temp file is
            ' removed.
            Dim ris As Boolean = _bunker.CompaqArchive(_bunker, _bunker_temp)
            _bunker_temp.CloseContainer()

            ' Replace old archive with the new one
            If ris Then

                ' The original is closed before its file is deleted and the temp file moved onto
                ' its name, and it is reopened only afterwards. The temp container was already
                ' closed above.
                _bunker.CloseContainer()

                ' Delete old archive and rename the new one
                System.IO.File.Delete(arch_file_name)
                System.IO.File.Move(tmpArchName, arch_file_name)
                _bunker.OpenContainer(arch_file_name, arch_file_password, 4194304)

                MessageBox.Show("Defragmentation has been completed successfully!", "FileBunker", MessageBoxButtons.OK, MessageBoxIcon.Information)

            Else

                ' If defragmentation failed, delete the temporary archive
                System.IO.File.Delete(tmpArchName)
                MessageBox.Show("An error occurred during defragmentation.", "FileBunker", MessageBoxButtons.OK, MessageBoxIcon.Error)

            End If

            ' Reload TreeView e ListView
            LoadTreeView()
            LoadListView()
            ' Update archive info
            UpdateArchiveInfo()

        Catch ex As Exception
            MessageBox.Show("Defragmentation error: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            cmdArchOpt.Image = My.Resources.CRIMSON
        End Try

    End Sub

    ''' <summary>
    ''' Only the tree accepts drops.
    ''' </summary>
    Private Sub InitDragDrop()

        tvArch.AllowDrop = True ' Enable drop in TreeView

    End Sub

    Private Sub tvArch_DragEnter(sender As Object, e As DragEventArgs) Handles tvArch.DragEnter

        ' Accept the drop only if it is a file
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            ' Copy is offered for file lists only; anything else is refused, so DragDrop is not
            ' raised for it.
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If

    End Sub

    Private Sub tvArch_DragDrop(sender As Object, e As DragEventArgs) Handles tvArch.DragDrop

        Try

            ' Check if the archive is open
            If _bunker.Status = 0 Then
                MessageBox.Show("To add files, you need to create and open the archive.")
                Exit Sub
            End If

            ' Reset stop process flag
            _bunker.StopProcess = False

            If e.Data.GetDataPresent(DataFormats.FileDrop) Then

                ' Items that are neither an existing folder nor an existing file are skipped. An
                ' exception from any item jumps to the Catch, which skips Update and the reloads
                ' for the whole drop.
                lockControls(e_process_tp.e_drag_drop_add)

                ' Get dropped files or folders
                Dim draggedItems As String() = CType(e.Data.GetData(DataFormats.FileDrop), String())

                ' Get drop point
                Dim dropPoint As Point = tvArch.PointToClient(New Point(e.X, e.Y))
                Dim targetNode As TreeNode = tvArch.GetNodeAt(dropPoint)

                ' Handle each dragged item
                For Each item As String In draggedItems

                    ' Check if it's a folder or file
                    If IO.Directory.Exists(item) Then
                        ' It's a folder, add it and its contents
                        If targetNode IsNot Nothing AndAlso targetNode.Tag IsNot Nothing Then

                            _bunker.AddFileAndFolders(item)

                        Else
                            ' Add the folder directly if no target node
                            _bunker.AddFileAndFolders(item)
                        End If

                    ElseIf IO.File.Exists(item) Then

                        ' Drag file into root if no target node
                        If targetNode IsNot Nothing AndAlso targetNode.Tag IsNot Nothing Then
                            _bunker.AddFile(item, item)
                        Else
                            _bunker.AddFile(item, item)
                        End If

                    End If

                Next

                lockControls(e_process_tp.e_stand_by)

                ' Conferma le modifiche all'archivio
                _bunker.Update()

                ' Ricarica TreeView e ListView per riflettere le modifiche
                LoadTreeView()
                LoadListView()
                UpdateArchiveInfo()

            End If

        Catch ex As Exception

            lockControls(e_process_tp.e_stand_by)
            MSG_CRITICAL("An error occurred during drag & drop: " & ex.Message)

        End Try

    End Sub

    Private Sub cmdExit_Click(sender As Object, e As EventArgs) Handles cmdExit.Click
        Me.Close()
    End Sub

    Private Sub cmdArchOpt_Click(sender As Object, e As EventArgs) Handles cmdArchOpt.Click

        Dim bOnTop As Boolean

        ' Save on top status
        bOnTop = chkOnTop.Checked

        ' Disable always on top
        mFunctions.AlwaysOnTop(Me, False, False)

        ' Topmost is turned off while the modal manager dialog is shown, so the dialog is not kept
        ' behind this form. It is then restored from chkOnTop.
        Dim managerForm As BunkerManagerForm = New BunkerManagerForm()
        managerForm.ShowDialog()

        ' If the dialog leaves either value empty, OpenArchive and LoadArchive return at their
        ' guards.
        arch_file_name = managerForm.arch_file_name
        arch_file_password = managerForm.arch_file_password

        managerForm = Nothing

        ' Restore always on top status
        mFunctions.AlwaysOnTop(Me, bOnTop, False)

        ' Open archive with given name and password
        OpenArchive()
        ' Load archive content into TreeView and ListView
        LoadArchive()

    End Sub

    Private Sub _bunker_ArchStatus(percent As Decimal, op As String) Handles _bunker.ArchStatus
        ' Aggiorna la barra di stato con la percentuale completata e l'operazione corrente
        Try
            lblStatus.Text = op
            ' The Try swallows the ArgumentOutOfRangeException a ProgressBar raises for values
            ' outside 0 to 100.
            pgbTotalFile.Value = Convert.ToInt32(percent)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Defrag writes into the temp container, so its progress events drive the same bars.
    ''' </summary>
    Private Sub _bunker_temp_ArchStatus(percent As Decimal, op As String) Handles _bunker_temp.ArchStatus
        ' Aggiorna la barra di stato con la percentuale completata e l'operazione corrente
        Try
            lblStatus.Text = op
            pgbTotalFile.Value = Convert.ToInt32(percent)
        Catch
        End Try
    End Sub

    Private Sub _bunker_CopyStatus(fileTotal As Integer, fileCount As Integer) Handles _bunker.CopyStatus
        lblStatus.Text = "ADD"
        pgbTotalFile.Value = CInt(fileCount / fileTotal * 100)
    End Sub


    Private Sub _bunker_FileStatus(fPath As String, fName As String, fSize As Decimal, bytesRemaining As Decimal, op As String) Handles _bunker.FileStatus
        lblStatus.Text = op
        ' For example, fSize 1000 with 250 bytes remaining gives 75. An fSize of 0 leaves the bar
        ' unchanged and avoids a division by zero.
        If fSize > 0 Then pgbPartialFile.Value = Convert.ToInt32(((fSize - bytesRemaining) / fSize) * 100)
    End Sub


    ''' <summary>
    ''' Keys must match the names of ImageList1's images: "fclosed", "fopen" and "bunker". The root
    ''' node keeps "bunker" in both states.
    ''' </summary>
    Private Sub tvArch_BeforeExpand(sender As Object, e As TreeViewCancelEventArgs) Handles tvArch.BeforeExpand

        ' Select the icon according to the expand/collapse state of the node
        If e.Node.Parent IsNot Nothing Then
            e.Node.ImageKey = "fopen"
            e.Node.SelectedImageKey = "fopen"
        Else
            e.Node.ImageKey = "bunker"
            e.Node.SelectedImageKey = "bunker"
        End If

    End Sub

    Private Sub tvArch_BeforeCollapse(sender As Object, e As TreeViewCancelEventArgs) Handles tvArch.BeforeCollapse

        ' Select the icon according to the expand/collapse state of the node
        If e.Node.Parent IsNot Nothing Then
            e.Node.ImageKey = "fclosed"
            e.Node.SelectedImageKey = "fclosed"
        Else
            e.Node.ImageKey = "bunker"
            e.Node.SelectedImageKey = "bunker"
        End If

    End Sub

    Private Sub chkOnTop_CheckedChanged(sender As Object, e As EventArgs) Handles chkOnTop.CheckedChanged

        ' Toggle always on top mode based on checkbox state
        mFunctions.AlwaysOnTop(Me, chkOnTop.Checked, False)

    End Sub

    Private Sub _bunker_temp_CopyStatus(fileTotal As Integer, fileCount As Integer) Handles _bunker_temp.CopyStatus
        lblStatus.Text = "ADD"
        pgbTotalFile.Value = CInt((fileCount / fileTotal) * 100)
    End Sub

    Private Sub _bunker_temp_FileStatus(fPath As String, fName As String, fSize As Decimal, bytesRemaining As Decimal, op As String) Handles _bunker_temp.FileStatus
        lblStatus.Text = op
        If fSize > 0 Then pgbPartialFile.Value = Convert.ToInt32(((fSize - bytesRemaining) / fSize) * 100)
    End Sub

    Private Sub cmdInfo_Click(sender As Object, e As EventArgs) Handles cmdInfo.Click

        Dim fInfo As fInfo = New fInfo()
        fInfo.ShowDialog(Me)

    End Sub

    ' Gestione errori ArchiveError per bunker
    Private Sub _bunker_ArchiveError(message As String, ex As Exception) Handles _bunker.ArchiveError
        ' Mostra un messaggio di errore all'utente
        MessageBox.Show(message)
    End Sub

    ''' <summary>
    ''' The flags stay set until the next add, extract, defrag or drop resets the one on _bunker;
    ''' deleting does not reset it.
    ''' </summary>
    Private Sub cmdStopProc_Click(sender As Object, e As EventArgs) Handles cmdStopProc.Click
        ' Set stop process flag to true
        _bunker.StopProcess = True
        If _bunker_temp IsNot Nothing Then _bunker_temp.StopProcess = True
    End Sub

End Class
