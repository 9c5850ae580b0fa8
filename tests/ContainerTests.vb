Imports System.IO
Imports Xunit

''' <summary>
''' EncryptedContainer used as the program uses it: create, close, open with the password, add,
''' Update, extract. The container loops pump the message loop, so these run under Xvfb.
''' </summary>
Public Class ContainerTests
    Implements IDisposable

    ''' <summary>
    ''' MB is declared Long, so products such as 3 * MB are computed as Long and compare directly
    ''' with the container's Long sizes.
    ''' </summary>
    Private Const MB As Long = 1024 * 1024
    Private ReadOnly _dir As String = Path.Combine(Path.GetTempPath(), "fbkr-" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' This list collects the ArchiveError message of every container passed through Watch. Tests
    ''' assert either the exact messages raised or that none were.
    ''' </summary>
    Private ReadOnly _errors As New List(Of String)

    Public Sub New()
        Directory.CreateDirectory(_dir)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(_dir, True)
    End Sub

    ''' <summary>
    ''' Parent folders are created as needed, and the content is pseudo-random from a seed equal to
    ''' the length. Length 0 declares data(-1), an empty array, so the file is written empty.
    ''' </summary>
    Private Function NewFile(name As String, length As Integer) As String
        Dim p As String = Path.Combine(_dir, name)
        Directory.CreateDirectory(Path.GetDirectoryName(p))
        Dim data(length - 1) As Byte
        Call New Random(length).NextBytes(data)
        File.WriteAllBytes(p, data)
        Return p
    End Function

    Private Function Added(c As EncryptedContainer, name As String, length As Integer) As String
        Dim p As String = NewFile(name, length)
        ' Each file is stored under its own full path, which is why ListFiles names compare equal
        ' to paths on disk.
        c.AddFile(p, p)
        Return p
    End Function

    Private Function Watch(c As EncryptedContainer) As EncryptedContainer
        AddHandler c.ArchiveError, Sub(message, ex) _errors.Add(message)
        Return c
    End Function

    ''' <summary> Created and closed as BunkerManagerForm does, then opened as fArchContent does. </summary>
    Private Function CreateAndOpen(name As String, size As Long, Optional ioBuffer As Integer = 4194304) As EncryptedContainer
        ' One instance creates and closes the file, and a second one opens it with the password.
        ' Every test therefore starts from a container read back from disk. ioBuffer is passed
        ' through to OpenContainer unchanged.
        Dim p As String = Path.Combine(_dir, name)
        Dim creator As EncryptedContainer = Watch(New EncryptedContainer())
        creator.CreateContainer(p, size, "secret", 8388608, False)
        creator.CloseContainer()
        Dim c As EncryptedContainer = Watch(New EncryptedContainer())
        Assert.True(c.OpenContainer(p, "secret", ioBuffer))
        Return c
    End Function

    <Fact>
    Public Sub CreateThenOpenWithPassword()
        Dim c As EncryptedContainer = CreateAndOpen("a.fbkr", 3 * MB)
        ' Status reads 1 while a container is open and 0 after a refused open. The file has
        ' exactly the requested size, and the data area is that size minus 1048576. Later tests
        ' find the first file stored at that same offset.
        Assert.Equal(1, c.Status)
        Assert.Equal(3 * MB, New FileInfo(c.PathArchive).Length)
        Assert.Equal(3 * MB - 1048576, c.DataTotalSize)
        Assert.Empty(c.ListFiles())
        c.CloseContainer()
        Assert.Empty(_errors)
    End Sub

    <Fact>
    Public Sub ObfuscatedCreateFillsDataAreaAndOpens()
        Dim p As String = Path.Combine(_dir, "o.fbkr")
        Dim c As EncryptedContainer = Watch(New EncryptedContainer())
        c.CreateContainer(p, 2 * MB, "secret", 262144, True)
        c.CloseContainer()
        ' The last 4 KiB of a fresh file are read back. With the final CreateContainer argument
        ' True, the data area is filled with bytes that are not all zero, and the flag is reported
        ' again after reopening. The closed instance c is reused for that open.
        Dim tail(4095) As Byte
        Using fs As New FileStream(p, FileMode.Open, FileAccess.Read)
            fs.Position = 2 * MB - tail.Length
            fs.Read(tail, 0, tail.Length)
        End Using
        Assert.Contains(tail, Function(b) b <> 0)
        Assert.True(c.OpenContainer(p, "secret"))
        Assert.True(c.IsObfuscated)
        c.CloseContainer()
    End Sub

    <Fact>
    Public Sub WrongPasswordIsRefused()
        Dim c As EncryptedContainer = CreateAndOpen("w.fbkr", 2 * MB)
        c.CloseContainer()
        ' The same closed instance is reopened with another password. The open fails, Status falls
        ' back to 0, and exactly one error is raised.
        Assert.False(c.OpenContainer(c.PathArchive, "other"))
        Assert.Equal(0, c.Status)
        Assert.Equal({"Decryption failed: wrong password or corrupted archive header."}, _errors)
    End Sub

    <Fact>
    Public Sub FilesAreAddedListedAndExtractedByteForByte()
        ' 256 KiB buffer for the add, 4 MiB for the extraction: the keystream must not depend on the
        ' chunk sizes. 300,001 bytes is above the buffer and not a multiple of 16.
        Dim c As EncryptedContainer = CreateAndOpen("f.fbkr", 4 * MB, 0)
        Dim big As String = Added(c, "in/big.bin", 300001)
        Dim small As String = Added(c, "in/small.txt", 5)
        c.Update()
        c.CloseContainer()
        Assert.True(c.OpenContainer(c.PathArchive, "secret"))
        ' Entries are listed in the order they were added, with their exact byte sizes. 300001 is
        ' not rounded up to a block size.
        Assert.Equal({big, small}, c.ListFiles().Select(Function(f) f.Name))
        Assert.Equal({300001L, 5L}, c.ListFiles().Select(Function(f) f.Size))
        Dim outDir As String = Path.Combine(_dir, "out")
        c.ExtractFile(big, outDir)
        c.ExtractFile(small, outDir)
        ' Extraction recreates the file's full path below outDir without its root, which is "/" on
        ' Unix. The expected path is therefore cut after GetPathRoot's length.
        Dim root As Integer = Path.GetPathRoot(Path.GetFullPath(big)).Length
        Assert.Equal(File.ReadAllBytes(big), File.ReadAllBytes(Path.Combine(outDir, Path.GetFullPath(big).Substring(root))))
        Assert.Equal(File.ReadAllBytes(small), File.ReadAllBytes(Path.Combine(outDir, Path.GetFullPath(small).Substring(root))))
        Assert.Empty(_errors)
    End Sub

    <Fact>
    Public Sub NamePresentOrTooLargeIsRefused()
        Dim c As EncryptedContainer = CreateAndOpen("d.fbkr", 2 * MB)
        Dim f As String = Added(c, "dup.txt", 10)
        ' The upper-cased name is refused as already present, so the name comparison ignores case.
        ' A 2 MiB file cannot fit in a 2 MiB archive's data area, which is 1 MiB. Only dup.txt
        ' remains.
        c.AddFile(f, f.ToUpperInvariant())
        Added(c, "large.bin", 2 * 1024 * 1024)
        Assert.Equal(1, c.FileCount)
        Assert.Equal(2, _errors.Count)
        Assert.StartsWith("Cannot add file: '", _errors(0))
        Assert.StartsWith("Insufficient space in the archive to add '", _errors(1))
    End Sub

    <Fact>
    Public Sub StoppedAddKeepsOnlyAFreeSlot()
        ' A stop ends the copy after its first 256 KiB block.
        Dim c As EncryptedContainer = CreateAndOpen("p.fbkr", 2 * MB, 0)
        c.StopProcess = True
        Added(c, "part.bin", 300001)
        Assert.Empty(c.ListFiles())
        c.StopProcess = False
        ' The stopped copy leaves no entry. The next add still lands at offset 1048576, the start
        ' of the data area, so the partial copy's space was left free and is reused.
        Added(c, "whole.bin", 300001)
        Assert.Equal(1048576L, c.ListFiles().Single().Offset)
        Assert.Empty(_errors)
    End Sub

    <Fact>
    Public Sub HeaderPastItsAreaIsNotWritten()
        ' About 250 entries with 4,000-character names fill the 1 MiB header area.
        Dim c As EncryptedContainer = CreateAndOpen("h.fbkr", 2 * MB)
        Dim first As String = Added(c, "first.bin", 5000)
        ' first.bin is saved before the header overflows. The compaction and the Update each
        ' report the same header error. After reopening, the earlier header still describes
        ' first.bin, and its data extracts intact. ExtractFileToDisk takes a target file path,
        ' whereas ExtractFile takes a folder.
        c.Update()
        Dim empty As String = NewFile("empty.bin", 0)
        For i As Integer = 1 To 300
            c.AddFile(empty, i & New String("n"c, 4000))
        Next
        Assert.False(c.CompaqArchive(c, CreateAndOpen("h.defrag.fbkr", 2 * MB)))
        c.Update()
        Assert.Equal({"I/O error while saving archive header.", "I/O error while saving archive header."}, _errors)
        c.CloseContainer()
        Assert.True(c.OpenContainer(c.PathArchive, "secret"))
        c.ExtractFileToDisk(first, first & ".out")
        Assert.Equal(File.ReadAllBytes(first), File.ReadAllBytes(first & ".out"))
    End Sub

    <Fact>
    Public Sub FolderIsAddedRecursively()
        Dim top As String = Path.Combine(_dir, "top")
        Dim files As String() = {NewFile("top/a.txt", 3), NewFile("top/in/b.txt", 4), NewFile("top/in/sub/c.txt", 5)}
        Directory.CreateDirectory(Path.Combine(_dir, "empty"))
        Dim c As EncryptedContainer = CreateAndOpen("r.fbkr", 2 * MB)
        Assert.True(c.AddFileAndFolders(top))
        ' The listing order is the order given in files: a.txt, then in/b.txt, then in/sub/c.txt.
        ' A folder with no files returns False and reports its full path.
        Assert.Equal(files, c.ListFiles().Select(Function(f) f.Name))
        Assert.False(c.AddFileAndFolders(Path.Combine(_dir, "empty")))
        Assert.Equal({"The selected folder is empty: " & Path.Combine(_dir, "empty")}, _errors)
    End Sub

    <Fact>
    Public Sub DeletedFileAndFolderFreeSlotsThatAreReused()
        Dim c As EncryptedContainer = CreateAndOpen("x.fbkr", 2 * MB)
        Dim a As String = Added(c, "a.bin", 5000)
        Added(c, "dir/b.bin", 100)
        Added(c, "dir/sub/c.bin", 100)
        c.DeleteFile(a)
        ' DeleteFolder also removes the entry under the nested sub folder. a.bin's 5000 bytes
        ' occupy a slot of 8192 bytes, and the slot starts at 1048576. again.bin's 3000 bytes fit
        ' there, so DataUsed does not grow and the new entry has that offset.
        c.DeleteFolder(Path.Combine(_dir, "dir"))
        c.Update()
        Assert.Equal(0, c.FileCount)
        Dim used As Long = c.DataUsed
        Dim again As String = Added(c, "again.bin", 3000)
        Assert.Equal(used, c.DataUsed)
        Assert.Equal(1048576L, c.ListFiles().Single().Offset)
        c.ExtractFileToDisk(again, Path.Combine(_dir, "again.out"))
        Assert.Equal(File.ReadAllBytes(again), File.ReadAllBytes(Path.Combine(_dir, "again.out")))
        Assert.Empty(_errors)
    End Sub

    <Fact>
    Public Sub CompaqArchiveCopiesActiveFilesIntact()
        Dim src As EncryptedContainer = CreateAndOpen("s.fbkr", 2 * MB)
        Dim keep1 As String = Added(src, "k1.bin", 70000)
        src.DeleteFile(Added(src, "gone.bin", 9000))
        Dim keep2 As String = Added(src, "k2.bin", 17)
        Dim dest As EncryptedContainer = CreateAndOpen("s.defrag.fbkr", 2 * MB)
        ' Only active entries are copied, so gone.bin is dropped. dest's DataUsed is the kept
        ' sizes, each rounded up: 70000 becomes 73728 and 17 becomes 4096, for 77824 in total.
        Assert.True(src.CompaqArchive(src, dest))
        dest.CloseContainer()
        Assert.True(dest.OpenContainer(dest.PathArchive, "secret"))
        Assert.Equal({keep1, keep2}, dest.ListFiles().Select(Function(f) f.Name))
        Assert.Equal(AlignUp(70000) + AlignUp(17), dest.DataUsed)
        For Each f As String In {keep1, keep2}
            dest.ExtractFileToDisk(f, f & ".out")
            Assert.Equal(File.ReadAllBytes(f), File.ReadAllBytes(f & ".out"))
        Next
        Assert.Empty(_errors)
    End Sub

    Private Shared Function AlignUp(n As Long) As Long
        ' Rounds up to a multiple of 4096: 17 gives 4096, 4096 stays 4096, and 4097 gives 8192.
        Return ((n + 4095) \ 4096) * 4096
    End Function

    <Fact>
    Public Sub UsageCountAndFragmentation()
        Dim c As EncryptedContainer = CreateAndOpen("u.fbkr", 3 * MB)
        Assert.Equal(0.0, c.FragmentationPercent)
        For i As Integer = 1 To 3
            Added(c, "u" & i & ".bin", 4096 * i)
        Next
        c.DeleteFile(Added(c, "u4.bin", 16384))
        ' 4 entries, 3 active holding 24 KiB of 40 KiB used: |0.75 - 0.6| = 0.15.
        Dim usage = c.GetUsageInfo()
        ' The tuple holds data total, used, free, and free plus the deleted 16384 bytes. A 3 MiB
        ' archive has a 2 MiB data area. The expected percentage is a logistic curve of steepness
        ' 20 centred on 0.5: a value of 0.15 gives 100/(1+e^7), about 0.091.
        Assert.Equal((2 * MB, 40960L, 2 * MB - 40960, 2 * MB - 40960 + 16384), usage)
        Assert.Equal(3, c.FileCount)
        Assert.Equal(100.0 / (1.0 + Math.Exp(-20.0 * (0.15 - 0.5))), c.FragmentationPercent, 6)
        Assert.Equal(c.DataTotalSize - c.DataUsed, c.DataFree)
    End Sub

End Class
