Imports System.IO
Imports System.Security.Cryptography

''' <summary>
''' Encrypted file container:
''' - CreateContainer with random salt, header IV and data area
''' - Salted, encrypted header (AES-GCM)
''' - Header FileEntry with a random per-file nonce (AES-CTR)
''' - Random data-area obfuscation before adding files
''' - I/O via FileStream with large buffers
''' </summary>
Public Class EncryptedContainer

#Region " Constants "

    ''' <summary> Header area size (first 64 bytes unencrypted). </summary>
    Private Const BOOT_SIZE As Integer = 64
    Private Const MAGIC As UInt32 = &H726B6266UI
    Private Const VERSION As UInt32 = 1

    ''' <summary> All file start offsets will be aligned to this value. </summary>
    Private Const ALIGN As Long = 4096

    Private Const MIN_IO_BUFFER As Integer = 256 * 1024
    Private Const DEF_IO_BUFFER As Integer = 4 * 1024 * 1024

    ''' <summary> Cached master key derived from the password. </summary>
    Private _masterKey As Byte()

    ''' <summary> Header CTR IV (16 bytes, stored in plaintext in BOOT_SIZE). </summary>
    Private _headerCtr As Byte()

    ''' <summary> Number of PBKDF2 iterations. </summary>
    Private Const PBKDF2_ITERS As Integer = 100_000

    ''' <summary> Header marker (UInt32, 4 bytes). </summary>
    Private Const HDR_MARK As UInt32 = &H48445231UI

#End Region

#Region " Architecture "

    Private _fs As FileStream
    Private _path As String
    Private _ioBufferSize As Integer
    Private _dataEndUsed As Long        ' to know the space used
    Private _totalSize As Long        ' total size of the file on disk
    Private _headerEntries As New List(Of FileEntry)
    Private _headerSize As Long
    Private _dataStart As Long
    Private _isObfuscated As Boolean = False
    Private _status As Integer = 0
    Private b_stop_process As Boolean
#End Region

#Region " Properties "

    ''' <summary> 0=closed, 1=open, 2=congruent, 3=busy. </summary>
    Public Property Status As Integer
        Get
            Return _status
        End Get
        Private Set(Value As Integer)
            ' The setter is private, but CompaqArchive can still set it on other instances because
            ' access is checked per class.
            _status = Value
        End Set
    End Property

    ''' <summary>
    ''' Nothing in this class resets the flag. Once it is set, every loop that checks it stops after
    ''' its first block until a caller sets it back to False.
    ''' </summary>
    Public Property StopProcess As Boolean
        Get
            Return b_stop_process
        End Get
        Set(Value As Boolean)
            b_stop_process = Value
        End Set
    End Property

    ''' <summary> TRUE  = the file has been obfuscated. </summary>
    Public ReadOnly Property IsObfuscated As Boolean
        Get
            Return _isObfuscated
        End Get
    End Property

    ''' <summary> Contains the complete path of the container. </summary>
    Public ReadOnly Property PathArchive As String
        Get
            Return _path
        End Get
    End Property

    ''' <summary>Total size of the file on disk (in bytes).</summary>
    Public ReadOnly Property TotalSize As Long
        Get
            Return _totalSize
        End Get
    End Property

    ''' <summary>Data area size in bytes (excludes header).</summary>
    Public ReadOnly Property DataTotalSize As Long
        Get
            Return _totalSize - _dataStart
        End Get
    End Property

    ''' <summary>Used bytes in the data area.</summary>
    Public ReadOnly Property DataUsed As Long
        Get
            Return _dataEndUsed - _dataStart
        End Get
    End Property

    ''' <summary>Free bytes available in the data area.</summary>
    Public ReadOnly Property DataFree As Long
        Get
            Return DataTotalSize - DataUsed
        End Get
    End Property

    ''' <summary>
    ''' Logistic sigmoid function.
    ''' </summary>
    Private Function Sigmoid(x As Double, k As Double, m As Double) As Double
        Return 1.0 / (1.0 + Math.Exp(-k * (x - m)))
    End Function

    ''' <summary>
    ''' Fragmentation percentage in the data area (0–100),
    ''' combining space factor and activeness difference.
    ''' </summary>
    Public ReadOnly Property FragmentationPercent As Double
        Get
            Dim totalDataSpace As Long = _dataEndUsed - _dataStart
            ' An empty or unused data area reports 0, which also keeps the division below from
            ' using zero.
            If totalDataSpace <= 0 OrElse _headerEntries.Count = 0 Then Return 0.0

            ' Initializations
            Dim activeSpace As Long = 0
            Dim activeCount As Integer = 0
            Dim totalCount As Integer = 0

            ' Single-pass scan
            For Each fe In _headerEntries
                ' Entries with AllocLength 0 are left out of both counts.
                If fe.AllocLength > 0 Then
                    totalCount += 1
                    If fe.State = EntryState.Active Then
                        activeCount += 1
                        activeSpace += fe.AllocLength
                    End If
                End If
            Next
            ' Guards ratioFiles when every entry has AllocLength 0.
            If totalCount = 0 Then Return 0.0

            ' Normalize ratios
            Dim ratioFiles As Double = activeCount / totalCount
            ' Example: 10 entries, 8 active holding 40 MiB of a 100 MiB used span, give ratioFiles
            ' 0.8 and ratioSpace 0.4.
            Dim ratioSpace As Double = activeSpace / totalDataSpace

            ' Difference and application of the sigmoid
            Dim diff As Double = Math.Abs(ratioFiles - ratioSpace)
            ' With k 20 and m 0.5, the result is about 0.005 at diff 0, 50 at diff 0.5 and 99.995
            ' at diff 1. The example above, diff 0.4, gives 1/(1+e^2), about 11.9.
            Dim k As Double = 20.0     ' slope
            Dim m As Double = 0.5      ' midpoint

            ' Return percentage 0–100
            Return (Sigmoid(diff, k, m) * 100.0)
        End Get
    End Property

    ''' <summary> Number of active files in the archive. </summary>
    Public ReadOnly Property FileCount As Integer
        Get
            Dim count As Integer = 0
            For Each fe In _headerEntries
                If fe.State = EntryState.Active Then count += 1
            Next
            Return count
        End Get
    End Property

#End Region

#Region " Events "

    ''' <summary> Progress for operations on aggregated files. </summary>
    ''' <param name="fileTotal">Total number of files.</param>
    ''' <param name="fileCount">Files currently processed.</param>
    Public Event CopyStatus(fileTotal As Integer, fileCount As Integer)

    ''' <summary> Progress for archive operations. </summary>
    ''' <param name="percent">Percentage (0–100).</param>
    ''' <param name="op">Operation ("DEF","OBF",...).</param>
    Public Event ArchStatus(percent As Decimal, op As String)

    ''' <summary> Progress for single-file add/extract operations. </summary>
    ''' <param name="fPath">File path.</param>
    ''' <param name="fName">File name.</param>
    ''' <param name="fSize">Total file size.</param>
    ''' <param name="bytesRemaining">Bytes remaining to process.</param>
    ''' <param name="op">Operation ("ADD","EXT","DEF",...).</param>
    Public Event FileStatus(fPath As String, fName As String, fSize As Decimal, bytesRemaining As Decimal, op As String)

    ''' <summary> Errors during archive operations. </summary>
    ''' <param name="message">Error message.</param>
    ''' <param name="ex">Exception, if present.</param>
    Public Event ArchiveError(message As String, ex As Exception)

#End Region

#Region " Crud Operations "

    ''' <summary> Creates a new container "sizeBytes" with the given password. </summary>
    Public Sub CreateContainer(path As String, sizeBytes As Long, password As String, Optional ioBufferSize As Integer = DEF_IO_BUFFER, Optional bObfuscate As Boolean = True)
        ' The bObfuscate flag decides whether the data area is filled with random data:
        ' - bObfuscate = False: _isObfuscated = False
        ' - bObfuscate = True:  _isObfuscated = True and the data area is overwritten with random bytes
        Dim bw As BinaryWriter = Nothing
        Try
            ' 1) Calculate the header size based on the capacity
            _headerSize = CalcHeaderSize(sizeBytes)
            ' The data area starts right after the reserved header area. The encrypted header is
            ' written in place from BOOT_SIZE and must stay below this offset.
            _dataStart = _headerSize

            ' 1.1) Check that the archive has sufficient space
            ' for the data area (minimum one ALIGN unit plus the header).
            If sizeBytes < (_headerSize + ALIGN) Then
                ' With the 1 MiB minimum header, the smallest accepted size is 1,048,576 + 4,096 =
                ' 1,052,672 bytes.
                Dim ex As New ArgumentException("The archive size is too small")
                RaiseEvent ArchiveError("Archive creation aborted: size too small.", ex)
                Status = 0
                Return
            End If

            ' 2) Open I/O buffer and create the stream
            _path = path
            ' Requests below 256 KiB are raised to MIN_IO_BUFFER. The FileStream's own buffer is
            ' always DEF_IO_BUFFER regardless.
            _ioBufferSize = Math.Max(MIN_IO_BUFFER, ioBufferSize)
            _fs = New FileStream(path, FileMode.Create, FileAccess.ReadWrite, FileShare.None, DEF_IO_BUFFER, FileOptions.None)
            ' The full size is reserved up front, so the container never grows, and AddFile checks
            ' space against this fixed _totalSize.
            _fs.SetLength(sizeBytes)
            _totalSize = sizeBytes

            ' Used to track the "minimum header"
            _headerEntries.Clear()
            ' Must be set before SaveHeaderInternal, which serializes it as the end of used data.
            _dataEndUsed = _dataStart


            ' 4) Prepare the salt and header CTR IV in plaintext
            Dim salt(15) As Byte
            Dim headerCtr(15) As Byte
            RandomNumberGenerator.Fill(salt)
            RandomNumberGenerator.Fill(headerCtr)

            ' 5) Write the header in plaintext (BOOT_SIZE)
            bw = New BinaryWriter(_fs, System.Text.Encoding.UTF8, True)
            ' Boot block: MAGIC(4) VERSION(4) headerSize(8) salt(16) header IV(16), which is 48 of
            ' the 64 reserved bytes, read back by OpenContainer in this order. leaveOpen True
            ' keeps _fs open when bw is closed.
            bw.Write(MAGIC)              ' UInt32
            bw.Write(VERSION)            ' UInt32
            bw.Write(_headerSize)        ' Int64
            bw.Write(salt)               ' Byte[16]
            bw.Write(headerCtr)          ' Byte[16]
            bw.Flush()

            ' 6) Derive masterKey and save header CTR
            _masterKey = DeriveKey(password, salt, 32)
            _headerCtr = headerCtr
            ' 6.1) Set the obfuscation flag
            '      _isObfuscated: True  -> the data area is filled with random data
            '                     False -> the data area is left as is
            _isObfuscated = bObfuscate

            ' 7) Serialize and encrypt the actual encrypted header (AES-GCM)
            SaveHeaderInternal()
            _fs.Flush()

            ' Runs after the header is written and touches only bytes from _dataStart on, so the
            ' header survives. Random fill makes unused space look like encrypted file data.
            If bObfuscate Then
                ' <-- data area obfuscation
                EncryptDataArea(ioBufferSize)
                ' EncryptDataArea closes and clears _fs when a write fails, so it may be Nothing
                ' here.
                If _fs IsNot Nothing Then
                    _fs.Flush()          ' essential before using CRYPTSTREAMs
                End If
            End If
            Status = 1
        Catch ex As Exception
            Try

                RaiseEvent ArchiveError("Error while creating the archive: " & ex.Message, ex)
            Catch

            End Try

            Status = 0
            If _fs IsNot Nothing Then
                Try
                    _fs.Flush()
                    _fs.Close()
                Catch : End Try
                _fs = Nothing
            End If
        Finally
            ' Release resources allocated in the function
            If bw IsNot Nothing Then
                Try : bw.Close() : Catch : End Try
                bw = Nothing
            End If
        End Try
    End Sub

    ''' <summary> 
    ''' Overwrites the whole data area with random data (called when bObfuscate is True).
    ''' </summary>
    Private Sub EncryptDataArea(ioBufferSize As Integer)
        Dim perc As Decimal = 0D
        Try
            If _fs Is Nothing Then
                RaiseEvent ArchiveError("EncryptDataArea: archive stream is closed or not opened.", Nothing)
                Try
                    Status = 0
                Catch
                End Try
                Return
            End If
            ' Calculate the total data size (remaining bytes to process)
            Dim totalDataSpace As Long = _totalSize - _dataStart
            If totalDataSpace <= 0 Then
                RaiseEvent ArchiveError("Invalid archive size for obfuscation.", Nothing)
                Return
            End If

            ' Position the stream at the start of the data area (right after the header)
            _fs.Position = _dataStart

            ' Create a buffer to contain the random data.
            ' The buffer is used to write random data in blocks.
            Dim buffer(0 To ioBufferSize - 1) As Byte
            Dim remaining As Long = totalDataSpace

            While remaining > 0
                ' Calculate the size of the next block to process:
                ' If "remaining" is less than the buffer length, use the remaining length.
                Dim currentBlock As Integer = CInt(Math.Min(remaining, buffer.Length))

                ' Fill the buffer with random bytes.
                System.Security.Cryptography.RandomNumberGenerator.Fill(buffer.AsSpan(0, currentBlock))
                ' Write random data to the stream at the current position.
                Try
                    _fs.Write(buffer, 0, currentBlock)
                Catch ex As Exception
                    RaiseEvent ArchiveError("Write failed during obfuscation.", ex)
                    ' The most secure solution to rollback the mismanagement that occurred at the OS level is to close the file,
                    Status = 0
                    Try
                        _fs.Flush()
                        _fs.Close()
                    Catch
                    End Try
                    _fs = Nothing
                    Return
                End Try
                ' Update the remaining bytes to process.
                remaining -= currentBlock
                ' Long divided by Long yields Double in Visual Basic, so 3 MiB done of 12 MiB
                ' gives 25.0.
                perc = CDec((totalDataSpace - remaining) / totalDataSpace * 100.0)
                ' Generate the event with the current percentage.
                RaiseEvent ArchStatus(perc, "OBF")
                mFunctions.WaitForProcess(1)
                ' If the stop process is requested (b_stop_process is True), exit the loop.
                If b_stop_process Then Exit While

            End While

            ' ensures that the user sees 100% at the end of the process.
            RaiseEvent ArchStatus(100D, "OBF")

        Catch ex As Exception
            Try
                ' Log, notify, and graceful close of the stream
                RaiseEvent ArchiveError("Error while obfuscating the data area.", ex)
            Catch
            End Try
            Try : Status = 0 : Catch : End Try

            If _fs IsNot Nothing Then
                Try
                    _fs.Flush()
                    _fs.Close()
                Catch : End Try
                _fs = Nothing
            End If
        End Try
    End Sub

    ''' <summary> Calculates the header size (minimum 1 MB, maximum 64 MB). </summary>
    Private Function CalcHeaderSize(sizeBytes As Long) As Long
        ' One byte of header per 1000 bytes of container, clamped. Examples: 500,000,000 gives
        ' 500,000, raised to 1,048,576; 10,000,000,000 gives 10,000,000; above about 67 GB the
        ' size is capped at 64 MiB.
        Dim h As Long = sizeBytes \ 1000
        If h < 1_048_576 Then h = 1_048_576
        If h > 67_108_864 Then h = 67_108_864
        Return h
    End Function

    ''' <summary> Open an existing container "OpenContainer" with the given password. </summary>
    Public Function OpenContainer(
        path As String,
        password As String,
        Optional ioBufferSize As Integer = DEF_IO_BUFFER
    ) As Boolean
        Dim hasError As Boolean = False
        Dim br As BinaryReader = Nothing

        Try
            ' 1) Open I/O buffer and create the stream
            _path = path
            _ioBufferSize = Math.Max(MIN_IO_BUFFER, ioBufferSize)
            ' FileShare.None locks the container for as long as it is open, so a second open of
            ' the same path fails with IOException.
            _fs = New FileStream(path, FileMode.Open, FileAccess.ReadWrite, FileShare.None, DEF_IO_BUFFER, FileOptions.None)
            _totalSize = _fs.Length

            ' 2) Read the header in plaintext (BOOT_SIZE)
            _fs.Position = 0
            ' leaveOpen True lets br.Close leave _fs open.
            br = New BinaryReader(_fs, System.Text.Encoding.UTF8, True)

            ' 2.1) Check MAGIC
            If br.ReadUInt32() <> MAGIC Then
                RaiseEvent ArchiveError("The archive is not consistent.", New InvalidDataException("Invalid MAGIC value."))
                hasError = True
                Exit Function
            End If

            ' 2.2) Check VERSION
            If br.ReadUInt32() <> VERSION Then
                RaiseEvent ArchiveError("Unsupported archive version.", New NotSupportedException("Invalid version."))
                hasError = True
                Exit Function
            End If

            ' 2.3) Read headerSize and verify that it is reasonable
            _headerSize = br.ReadInt64()
            ' These are the same 1 MiB to 64 MiB bounds that CalcHeaderSize clamps to. The two
            ' must stay in step, or newly created containers would fail to open.
            If _headerSize < 1_048_576 OrElse _headerSize > 67_108_864 Then
                RaiseEvent ArchiveError("The header size is not valid.", New InvalidDataException("Invalid header size."))
                hasError = True
                Exit Function
            End If
            Dim salt() As Byte = br.ReadBytes(16)
            _headerCtr = br.ReadBytes(16)

            ' 3) Derive the masterKey and cache it
            _masterKey = DeriveKey(password, salt, 32)

            ' 4) Calculate the start of the data area (used for header + data area verification)
            _dataStart = _headerSize

            ' 5) Load the encrypted header
            If LoadHeaderInternal() Then
                _status = 1 ' 1 = open
            Else
                _status = 0 ' 0 = closed
                hasError = True
            End If

        Catch ex As FileNotFoundException
            hasError = True
            RaiseEvent ArchiveError("Archive file not found: " & path, ex)
            ' Returns with error
        Catch ex As IOException
            hasError = True
            RaiseEvent ArchiveError("I/O error while opening the archive.", ex)
            ' Returns with error
        Catch ex As Exception
            hasError = True
            RaiseEvent ArchiveError("Unexpected error while opening the archive.", ex)
            ' Returns with error
        Finally
            ' Runs on every exit, including the Exit Function calls above. It closes br, releases
            ' _fs on failure, and is the single place that sets _status and the return value.
            If br IsNot Nothing Then
                Try : br.Close() : Catch : End Try : br = Nothing
            End If
            ' If error, close the stream here to be safer
            If _fs IsNot Nothing Then
                If hasError Then
                    Try : _fs.Close() : Catch : End Try
                    _fs = Nothing
                End If
            End If
            ' Set _status field and return open result
            If hasError Then
                _status = 0
                OpenContainer = False
            Else
                _status = 1
                OpenContainer = True
            End If
        End Try
    End Function

    ''' <summary> Closes the current container. </summary>
    Public Sub CloseContainer()
        If _fs IsNot Nothing Then
            ' Only flushes and closes. It does not save the header, so adds and deletes since the
            ' last Update() are lost.
            _fs.Flush()
            _fs.Close()
            _fs = Nothing
        End If
        _status = 0
    End Sub

    ''' <summary> Adds a file; reports an error if a file with the same name already exists. </summary>
    Public Sub AddFile(sourcePath As String, logicalName As String)
        ' The new entry exists only in memory until Update() rewrites the header. Closing without
        ' Update() loses it, although its bytes were already written.
        Dim fs As FileStream = Nothing
        Dim aesCtr As AesCtrCryptoStream = Nothing

        Try
            ' --- Ensure a file with the same name is not already present
            If FindByName(logicalName) IsNot Nothing Then
                ' FindByName compares case-insensitively and skips Deleted entries. So 'A.txt'
                ' blocks 'a.txt', but a deleted name can be added again.
                RaiseEvent ArchiveError("Cannot add file: '" & logicalName & "' already exists in the archive.", New IOException("File already exists."))
                Exit Sub
            End If
            ' 1) Open source stream
            fs = New FileStream(
                sourcePath, FileMode.Open, FileAccess.Read,
                FileShare.Read, DEF_IO_BUFFER,
                FileOptions.SequentialScan
            )

            ' Example: a 10,000-byte file reserves AlignUp(10000, 4096) = 12,288 bytes, while an
            ' empty file reserves 0.
            Dim fileSize As Long = fs.Length
            ' 1.1) Calculate size aligned to ALIGN
            Dim allocSize As Long = AlignUp(fileSize, ALIGN)
            ' Start offset of the new file (computed below)
            Dim Start As Long = -1

            ' 1.2) Look for the first available (freed) block of sufficient space in the header.
            '      If found: use it as a base to write the new file.
            '      The header is saved later by Update()
            Dim reusedSlot As Boolean = False
            Dim reusedEntry As FileEntry = Nothing
            ' First fit: the first Deleted entry large enough is taken whole, with no split. A 4
            ' KiB file placed in a 1 MiB slot keeps the full 1 MiB as AllocLength, and with
            ' allocSize 0 any Deleted entry matches.
            For Each fe In _headerEntries
                If fe.State = EntryState.Deleted AndAlso fe.AllocLength >= allocSize Then
                    Start = fe.Offset
                    allocSize = fe.AllocLength             ' maintains free space
                    reusedSlot = True
                    reusedEntry = fe
                    Exit For
                End If
            Next

            ' 1.3) If no reusable slot found -> fall back to standard allocation at end of used data area.
            '      Ensure there is sufficient space at the end before writing.
            '
            If Not reusedSlot Then
                Start = _dataEndUsed
                ' The check is against the fixed container length. The space is reserved by
                ' advancing _dataEndUsed before any byte is written.
                If (_dataEndUsed + allocSize) > _totalSize Then
                    RaiseEvent ArchiveError("Insufficient space in the archive to add '" & logicalName & "'.", New IOException("Insufficient archive space."))
                    Exit Sub
                End If
                _dataEndUsed += allocSize
            Else
                ' Slot reused: remove it from the header now so that
                ' in case of IO error it is not saved as ACTIVE.
                _headerEntries.Remove(reusedEntry)
            End If

            ' 2) Create FileEntry with a random Nonce
            Dim fe2 As New FileEntry With {
            .State = EntryState.Active,
            .NameUtf8 = System.Text.Encoding.UTF8.GetBytes(logicalName),
            .Offset = Start,
            .Length = fileSize,
            .AllocLength = allocSize,
            .CreatedUtc = DateTime.UtcNow.Ticks,
            .ModifiedUtc = .CreatedUtc,
            .Nonce = New Byte(15) {}
        }

            ' Generate a random 16-byte value
            RandomNumberGenerator.Fill(fe2.Nonce)

            ' 3) Initialize CTR with Nonce
            aesCtr = New AesCtrCryptoStream()
            ' Every write gets its own random 16-byte nonce under the one master key, so a reused
            ' slot is never encrypted with the keystream of the file that held it before.
            aesCtr.InitRawKey(_masterKey, fe2.Nonce)

            ' 4) Position destination stream at allocated Offset
            _fs.Position = Start

            ' 5) Copy + encrypt
            Dim buf(0 To _ioBufferSize - 1) As Byte
            Dim remaining As Long = fileSize

            While remaining > 0
                Dim blk As Integer = CInt(Math.Min(remaining, buf.Length))
                ' A source shorter than its reported length ends the loop on a zero read.
                Dim read As Integer = fs.Read(buf, 0, blk)
                If read <= 0 Then Exit While
                aesCtr.CryptArray(buf, read)
                _fs.Write(buf, 0, read)
                remaining -= read

                RaiseEvent FileStatus(sourcePath, logicalName, fileSize, remaining, "ADD")
                mFunctions.WaitForProcess(1)
                ' If the stop process is requested (b_stop_process is True), exit the loop.
                If b_stop_process Then Exit While
            End While

            ' 6) Update header: a file cut short by a stop or a short read keeps only its slot, as
            '    a Deleted entry that later adds can reuse
            If remaining > 0 Then fe2.State = EntryState.Deleted
            _headerEntries.Add(fe2)

            ' 7) No calls to flushing or further SaveHeaderInternal here.

        Catch ex As Exception
            ' NOTE: if the header is not updated with _headerEntries.Add after opening
            ' the stream, the operation can be safely considered undone -
            ' the space allocated in the archive can later be reused.
            RaiseEvent ArchiveError("Error while adding file '" & sourcePath & "'.", ex)
            Status = 0
        Finally
            ' Clean up resources
            If fs IsNot Nothing Then
                Try : fs.Close() : Catch : End Try
            End If
            If aesCtr IsNot Nothing Then
                Try : aesCtr.Dispose() : Catch : End Try
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Recursive: a folder's own files come before those of its subfolders. A folder that cannot be
    ''' listed is skipped without notice together with everything below it, and partial results are
    ''' kept.
    ''' </summary>
    Public Function GetFilesInFolders(sPath As String) As List(Of String)
        Dim fileList As New List(Of String)
        Try
            If System.IO.Directory.Exists(sPath) Then
                fileList.AddRange(System.IO.Directory.GetFiles(sPath))
                For Each s As String In System.IO.Directory.GetDirectories(sPath)
                    fileList.AddRange(Me.GetFilesInFolders(s))
                Next
            End If
        Catch Ex As Exception
        End Try
        Return fileList
    End Function

    ''' <summary> Adds a complete directory (folder and subfolders) to the container. </summary>
    Public Function AddFileAndFolders(srcFolder As String) As Boolean
        Try
            If Not System.IO.Directory.Exists(srcFolder) Then
                RaiseEvent ArchiveError("The selected folder does not exist: " & srcFolder, New DirectoryNotFoundException("Folder not found."))
                Return False
            End If

            Dim fileList = GetFilesInFolders(srcFolder)
            Dim fileTotal As Integer = fileList.Count
            If fileTotal = 0 Then
                RaiseEvent ArchiveError("The selected folder is empty: " & srcFolder, New IOException("No files found in folder."))
                Return False
            End If

            Dim currentCount As Integer = 0
            For Each filePath As String In fileList
                Try
                    ' The full source path, drive included, becomes the logical name. ExtractFile
                    ' and DeleteFolder strip the root when rebuilding or matching paths.
                    Dim logicalName As String = filePath
                    ' AddFile reports its failures, including lack of space, through ArchiveError
                    ' and does not rethrow, so the loop carries on with the next file.
                    Call AddFile(filePath, logicalName)
                    currentCount += 1
                    ' Counts files attempted, not files stored.
                    RaiseEvent CopyStatus(fileTotal, currentCount)
                    mFunctions.WaitForProcess(1)
                    ' If the stop process is requested (b_stop_process is True), exit the loop.
                    If b_stop_process Then Exit For
                Catch ex As IOException
                    ' Specific error: insufficient space
                    RaiseEvent ArchiveError("Insufficient space while adding folder: " & srcFolder, ex)
                    Exit For
                Catch ex As Exception
                    ' Error for individual file
                    RaiseEvent ArchiveError("Error adding file '" & filePath & "'.", ex)
                    ' NOTE: do not return False yet; let's continue with other files
                End Try
            Next

            Return True
        Catch ex As Exception
            ' Global error of the Folder
            RaiseEvent ArchiveError("Unexpected error while adding folder '" & srcFolder & "'.", ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Save the encrypted header. It is a rewrite of metadata (file headers) into the reserved area, at the beginning of the container.
    ''' Previously, headerEntries needed to be updated.
    ''' SaveHeaderInternal() serializes, encrypts (AES-GCM),
    ''' and overwrites the header area without deleting or truncating the archive.
    ''' </summary>
    Public Sub Update()
        Try
            ' SaveHeaderInternal catches and reports its own failures without rethrowing, so this
            ' handler only sees exceptions that escape it, such as ones thrown by an ArchiveError
            ' handler.
            SaveHeaderInternal()
        Catch ex As Exception
            RaiseEvent ArchiveError("Error while updating the archive header.", ex)
            Status = 0
            If _fs IsNot Nothing Then
                Try
                    _fs.Flush()
                    _fs.Close()
                Catch : End Try
                _fs = Nothing
            End If
        End Try
    End Sub

#End Region

#Region " Manipulation "

    ''' <summary> Extracts a file from the container. </summary>
    Public Sub ExtractFile(logicalName As String, destinationPath As String)
        Dim fs As FileStream = Nothing
        Dim aesCtr As AesCtrCryptoStream = Nothing
        ' IMPORTANT: _fs (container stream) must remain open

        Dim destFile As String
        Dim Name As String = Path.GetFileName(logicalName)
        Try
            ' 1) Locate the entry in headerEntries
            Dim fe As FileEntry = FindByName(logicalName)
            If fe Is Nothing OrElse fe.State <> EntryState.Active Then
                RaiseEvent ArchiveError("File not found in archive: " & logicalName, New FileNotFoundException("File not found."))
                Return
            End If

            ' 2) Build destination file path
            destFile = BuildDestPath(logicalName, destinationPath)
            ' BuildDestPath creates any missing folders under destinationPath before the file is
            ' opened.
            If String.IsNullOrEmpty(destFile) Then
                RaiseEvent ArchiveError("Invalid destination path for extraction.", New IOException("Destination path is invalid."))
                Return
            End If

            ' 3) Open destination stream in write mode
            fs = New FileStream(
            destFile, FileMode.Create, FileAccess.Write,
            FileShare.None, DEF_IO_BUFFER,
            FileOptions.SequentialScan
        )

            ' 4) Initialize AesCtr with the file's Nonce (no Seek)
            aesCtr = New AesCtrCryptoStream()
            ' The keystream starts fresh from the file's nonce, so reading has to begin at
            ' fe.Offset and proceed in order.
            aesCtr.InitRawKey(_masterKey, fe.Nonce)

            ' 5) Position the container stream at the start of the file data
            _fs.Position = fe.Offset

            ' 6) Copy + decrypt
            Dim buf(0 To _ioBufferSize - 1) As Byte
            ' Reads fe.Length bytes, not AllocLength, so the alignment padding after the file is
            ' never decrypted.
            Dim remaining As Long = fe.Length

            While remaining > 0
                Dim blk As Integer = CInt(Math.Min(remaining, buf.Length))
                Dim read As Integer = _fs.Read(buf, 0, blk)
                If read <= 0 Then Exit While

                aesCtr.CryptArray(buf, read)
                fs.Write(buf, 0, read)

                remaining -= read
                RaiseEvent FileStatus(destinationPath, Name, fe.Length, remaining, "EXT")
                mFunctions.WaitForProcess(1)
                ' A stop leaves a truncated file at destFile. FileMode.Create has already replaced
                ' any earlier file there.
                If b_stop_process Then Exit While

            End While

        Catch ex As IOException
            RaiseEvent ArchiveError("I/O error while extracting file '" & logicalName & "'.", ex)
            Status = 0
        Catch ex As System.Security.Cryptography.CryptographicException
            RaiseEvent ArchiveError("Decryption error while extracting '" & logicalName & "'. Possibly wrong password or damaged file.", ex)
            Status = 0
        Catch ex As Exception
            RaiseEvent ArchiveError("Unexpected error while extracting '" & logicalName & "'.", ex)
            Status = 0
        Finally
            ' Clean up resources and handles
            If fs IsNot Nothing Then
                Try : fs.Close() : Catch : End Try
            End If
            If aesCtr IsNot Nothing Then
                Try : aesCtr.Dispose() : Catch : End Try
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Deletes a file from the container (logical deletion = Deleted tombstone).
    ''' Only updates the state to Deleted; <see cref="GetUsageInfo"/> calculates the actual free space.
    ''' For optimization reasons, saving the header should be handled externally:
    ''' the UI can decide when to call Update() after one or more deletions,
    ''' avoiding rewriting the whole encrypted header at each logical delete in the archive.
    ''' </summary>
    Public Sub DeleteFile(logicalName As String)
        Dim removed As FileEntry = Nothing
        Try
            removed = FindByName(logicalName)
            If removed Is Nothing Then
                RaiseEvent ArchiveError("File not found in archive: " & logicalName, New FileNotFoundException("File not found."))
                Return
            End If
            ' Only the state changes, and only in memory until Update(). _dataEndUsed stays put,
            ' and the bytes remain until AddFile reuses the slot or compaction leaves it behind.
            removed.State = EntryState.Deleted

            ' Here we can analyze the freed space to consider a call at Update()
            ' so not to overload the disk with continuous overwrites of encrypted metadata

        Catch ex As Exception
            RaiseEvent ArchiveError("Error while deleting file '" & logicalName & "'.", ex)
            Status = 0
        End Try
    End Sub

    Public Sub DeleteFolder(folderPath As String)
        ' Normalization: if empty string -> delete everything
        Try
            ' An empty or Nothing path marks every active entry Deleted.
            If String.IsNullOrEmpty(folderPath) Then
                For Each fe In _headerEntries
                    If fe.State = EntryState.Active Then
                        fe.State = EntryState.Deleted
                    End If
                Next
                Return
            End If

            ' Normalize the target path
            Dim prefix As String = NormalizeLogicalPath(folderPath)


            ' Ensure it ends with backslash
            If Not prefix.EndsWith("\") Then prefix &= "\"

            ' Iterate over entries in the header
            For Each fe In _headerEntries
                ' The trailing backslash on prefix makes 'Docs' match 'Docs\a.txt' but not
                ' 'Docs2\a.txt'. Both sides are normalized, so 'C:\Docs' also matches an entry
                ' stored as 'D:/Docs/a.txt'.
                If fe.State = EntryState.Active Then
                    ' Convert name from UTF-8 byte[] -> string (safe: return empty if null/error)
                    Dim name As String = ""
                    Try
                        If fe.NameUtf8 IsNot Nothing AndAlso fe.NameUtf8.Length > 0 Then
                            name = System.Text.Encoding.UTF8.GetString(fe.NameUtf8)
                        End If
                    Catch
                        name = ""
                    End Try

                    ' Normalize and compare with prefix
                    Dim entryNorm As String = NormalizeLogicalPath(name)
                    If entryNorm.StartsWith(prefix, StringComparison.OrdinalIgnoreCase) Then
                        fe.State = EntryState.Deleted
                    End If
                End If
            Next
        Catch ex As Exception
            RaiseEvent ArchiveError("Error while deleting folder: " & folderPath, ex)
        End Try

    End Sub

    ''' <summary>
    ''' Produces a rootless, backslash-separated form: 'C:/Data/x.txt' and '\Data\x.txt' both become
    ''' 'Data\x.txt'. On an exception, the partly converted string is returned.
    ''' </summary>
    Private Function NormalizeLogicalPath(s As String) As String
        Try
            If String.IsNullOrEmpty(s) Then Return ""
            ' Replace all forward slashes with backslashes
            s = s.Replace("/", "\")
            ' Remove the drive root if present
            Dim root As String = IO.Path.GetPathRoot(s)
            If Not String.IsNullOrEmpty(root) AndAlso s.StartsWith(root, StringComparison.OrdinalIgnoreCase) Then
                s = s.Substring(root.Length)
            End If

            ' Remove any leading backslashes
            While s.StartsWith("\")
                s = s.Substring(1)
            End While
            ' Return the normalized path
            Return s
        Catch
            Return s
        End Try

    End Function
#End Region

#Region " Information "

    ''' <summary> List of active files in the archive. </summary>
    Public Function ListFiles() As List(Of ContainerFileInfo)
        Dim infos As New List(Of ContainerFileInfo)
        For Each fe In _headerEntries
            If fe.State = EntryState.Active Then
                Dim info As New ContainerFileInfo
                Dim s As String = ""
                Try
                    If fe.NameUtf8 IsNot Nothing AndAlso fe.NameUtf8.Length > 0 Then
                        s = System.Text.Encoding.UTF8.GetString(fe.NameUtf8)
                    End If
                Catch
                    s = "<not_valid_name>"
                End Try

                info.Name = s
                info.Size = fe.Length
                info.Offset = fe.Offset
                ' Timestamps are stored as UTC ticks, as AddFile writes them from
                ' DateTime.UtcNow.Ticks.
                info.CreatedUtc = New DateTime(fe.CreatedUtc, DateTimeKind.Utc)
                info.ModifiedUtc = New DateTime(fe.ModifiedUtc, DateTimeKind.Utc)
                infos.Add(info)
            End If
        Next
        Return infos
    End Function

#End Region

#Region " Encrypted Container Utils "

    ''' <summary>
    ''' Serializes the header, encrypts it with AES-GCM and writes it to _fs,
    ''' not overwriting and not truncating the file.
    ''' The portion of the file occupied by the header is reused/overwritten in place.
    ''' Also called by Update() to refresh header metadata.
    ''' </summary>
    Private Sub SaveHeaderInternal()
        Dim ms As MemoryStream = Nothing
        Dim bw As BinaryWriter = Nothing
        Dim gcm As System.Security.Cryptography.AesGcm = Nothing
        Try
            ' 1) Serialize the header (headerEntries + metadata)
            ms = New MemoryStream()
            bw = New BinaryWriter(ms, System.Text.Encoding.UTF8)

            ' 1.1) Header signature
            bw.Write(HDR_MARK)

            ' 1.2) Serialization version (V3)
            bw.Write(CUInt(3))

            ' 1.3) Placeholder for the plaintext length (filled in below)
            bw.Write(0UI)

            ' 1.4) Number of file headers present in the archive
            '      Must always be placed just after the length field
            bw.Write(CUInt(_headerEntries.Count))
            ' 1.5) Data area usage (no longer affected by Deleted tombstones)
            bw.Write(_dataEndUsed)

            ' 1.6) Obfuscation flag (True/False)
            bw.Write(CByte(If(_isObfuscated, 1, 0)))

            ' 1.7) Serialization of each FileEntry
            For Each fe In _headerEntries
                ' Per-entry layout: State(1) NameLen(2) Name Offset(8) Length(8) AllocLength(8)
                ' Created(8) Modified(8) Nonce(16).
                bw.Write(CByte(fe.State))
                Dim nameBytes() As Byte = If(fe.NameUtf8, New Byte() {})
                ' CUShort is a checked conversion, so a name longer than 65,535 UTF-8 bytes throws
                ' OverflowException. The generic catch turns that into an ArchiveError and Status
                ' 0, and nothing is written.
                Dim nameLen As UInt16 = CUShort(nameBytes.Length)
                bw.Write(nameLen)
                If nameLen > 0 Then bw.Write(nameBytes)
                bw.Write(fe.Offset)
                bw.Write(fe.Length)
                bw.Write(fe.AllocLength)
                bw.Write(fe.CreatedUtc)
                bw.Write(fe.ModifiedUtc)

                ' 1.7.1) Generate a random 16-byte value for AES-CTR
                '        (only if it does not exist or is corrupted, i.e., not 16 bytes long)
                If fe.Nonce Is Nothing OrElse fe.Nonce.Length <> 16 Then
                    ' Only an entry whose nonce is missing or not 16 bytes gets a new one here.
                    ' Valid nonces are written back unchanged, since the file data was encrypted
                    ' under them.
                    fe.Nonce = New Byte(15) {}
                    RandomNumberGenerator.Fill(fe.Nonce)
                End If
                bw.Write(fe.Nonce)
            Next

            bw.Flush()


            ' 2) Make the plaintext available for encryption
            Dim plain() As Byte = ms.ToArray()

            ' 2.1) Insert the plaintext length
            '      -> total position 8 (after MARK 4 + VER 4 bytes)
            Array.Copy(
            BitConverter.GetBytes(CType(Math.Min(plain.Length, UInt32.MaxValue), UInt32)),
            0,
            plain,
            8,
            4
        )
            ' 3) Generate IV (nonce) for GCM
            Dim nonce(11) As Byte
            ' A fresh 12-byte GCM nonce on every save is needed because the same master key seals
            ' every header version. Repeating a nonce under one key would break GCM's
            ' confidentiality and integrity.
            RandomNumberGenerator.Fill(nonce)

            ' 4) Encrypt
            Dim cipher(0 To plain.Length - 1) As Byte
            ' AES-GCM output has the same length as its input, so the cipher length written in
            ' front equals plain.Length, which is also stored at offset 8 inside the plaintext.
            Dim tag(15) As Byte
            gcm = New System.Security.Cryptography.AesGcm(_masterKey, 16)
            gcm.Encrypt(nonce, plain, cipher, tag)
            ' 5) Overwrite the header area in place (_fs)
            '    Structure: [Length(4)][Nonce(12)][Cipher(len)][Tag(16)]

            ' The block written from BOOT_SIZE is 4 + 12 + cipher.Length + 16 bytes and must end
            ' before _dataStart, where file data begins. Each entry serializes to 59 bytes plus
            ' its UTF-8 name, and the fixed fields take 25. With the 1 MiB minimum header, that
            ' fits about 14,000 entries with 15-byte names. A larger header is not written.
            If BOOT_SIZE + 4 + nonce.Length + cipher.Length + tag.Length > _dataStart Then Throw New IOException("The header area of the archive is full.")

            ' Positioning the stream right after the portion of the first BOOT_SIZE bytes
            _fs.Position = BOOT_SIZE

            ' 5.1) Write the ciphertext length (4 bytes prefix)
            Dim nb() As Byte = BitConverter.GetBytes(CUInt(cipher.Length))
            _fs.Write(nb, 0, nb.Length)

            ' 5.2) Write GCM nonce (12 bytes)
            _fs.Write(nonce, 0, nonce.Length)

            ' 5.3) Write ciphertext
            _fs.Write(cipher, 0, cipher.Length)

            ' 5.4) Write tag (16 bytes)
            _fs.Write(tag, 0, tag.Length)

            ' 5.5) Flush to ensure physical saving
            _fs.Flush()

            ' NOTE: we do NOT truncate the file; any residual file (due to old tombstones
            ' not overwritten) will become vacant and reusable later.

        Catch ex As System.Security.Cryptography.CryptographicException
            RaiseEvent ArchiveError("Encryption error while saving archive header (AES-GCM failure).", ex)
            Status = 0
        Catch ex As IOException
            RaiseEvent ArchiveError("I/O error while saving archive header.", ex)
            Status = 0
        Catch ex As Exception
            RaiseEvent ArchiveError("Unexpected error while saving archive header.", ex)
            Status = 0
        Finally
            If bw IsNot Nothing Then
                Try : bw.Close() : Catch : End Try
            End If
            If ms IsNot Nothing Then
                Try : ms.Close() : Catch : End Try
            End If
            If gcm IsNot Nothing Then
                Try : gcm.Dispose() : Catch : End Try
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Loads and decrypts the encrypted header (AES-GCM) from _fs,
    ''' reconstructing _headerEntries and header metadata (FileEntry nonce).
    ''' </summary>
    Private Function LoadHeaderInternal() As Boolean
        Dim Resultstatus As Boolean
        Dim hasError As Boolean = False
        Dim br As BinaryReader = Nothing
        Dim ms As MemoryStream = Nothing
        Dim gcm As System.Security.Cryptography.AesGcm = Nothing

        Try
            ' 1) Reset list
            _headerEntries.Clear()

            ' 2) Read the encrypted header after the BOOT_SIZE zone
            _fs.Position = BOOT_SIZE
            ' The read sequence mirrors SaveHeaderInternal: 4-byte length, 12-byte nonce,
            ' ciphertext, 16-byte tag. Any short read aborts the load.
            Dim lenBuf(0 To 3) As Byte

            ' 2.1) Length of ciphertext
            If _fs.Read(lenBuf, 0, lenBuf.Length) <> lenBuf.Length Then
                RaiseEvent ArchiveError("Incomplete header data.", New IOException("Incomplete header data."))
                ' Returns with error
                hasError = True
                GoTo EndReturn
            End If
            Dim cipherLen As UInt32 = BitConverter.ToUInt32(lenBuf, 0)

            ' 2.2) Read the GCM nonce (IV, 12 bytes)
            Dim nonce(0 To 11) As Byte
            If _fs.Read(nonce, 0, nonce.Length) <> nonce.Length Then
                RaiseEvent ArchiveError("Missing or incomplete GCM nonce.", New IOException("GCM nonce incomplete."))
                ' Returns with error
                hasError = True
                GoTo EndReturn
            End If

            ' 2.3) Read the ciphertext from the file
            If cipherLen <= 0 Then
                RaiseEvent ArchiveError("Invalid ciphertext length in archive header.", New InvalidDataException("Invalid ciphertext length."))
                ' Returns with error
                hasError = True
                GoTo EndReturn
            End If
            ' cipherLen is UInt32, so the zero test above is its only lower bound. A value over
            ' Int32.MaxValue makes CInt throw OverflowException, which the generic catch reports.
            ' The length also decides where the tag is read from, so a wrong prefix makes Decrypt
            ' fail.
            Dim cipher(0 To CInt(cipherLen - 1)) As Byte
            If _fs.Read(cipher, 0, cipher.Length) <> cipher.Length Then
                RaiseEvent ArchiveError("Incomplete ciphertext data in archive header.", New IOException("Incomplete ciphertext."))
                ' Returns with error
                hasError = True
                GoTo EndReturn
            End If

            ' 2.4) Read the tag (16 bytes) used by AES-GCM for integrity
            Dim tag(0 To 15) As Byte
            If _fs.Read(tag, 0, tag.Length) <> tag.Length Then
                RaiseEvent ArchiveError("Missing or incomplete AES-GCM authentication tag.", New IOException("Tag missing or incomplete."))
                ' Returns with error
                hasError = True
                GoTo EndReturn
            End If

            ' 3) Decrypt and authenticate the header
            Dim plain(0 To cipher.Length - 1) As Byte
            gcm = New System.Security.Cryptography.AesGcm(_masterKey, 16)
            ' This tag check is the only password check. A wrong password derives a different key,
            ' so Decrypt throws CryptographicException and the catch below reports it. A tampered
            ' header fails the same way.
            gcm.Decrypt(nonce, cipher, tag, plain)

            ' 4) Parse the plaintext header
            ms = New MemoryStream(plain, False)
            br = New BinaryReader(ms, System.Text.Encoding.UTF8)

            ' 4.1) Signature
            If br.ReadUInt32() <> HDR_MARK Then
                RaiseEvent ArchiveError("Invalid archive header signature.", New InvalidDataException("Header not valid."))
                ' Returns with error
                hasError = True
                GoTo EndReturn
            End If

            ' 4.2) Version
            Dim ver As UInt32 = br.ReadUInt32()
            ' Versions 2 and 3 are accepted, while SaveHeaderInternal always writes 3.
            If ver < 2UI OrElse ver > 3UI Then
                RaiseEvent ArchiveError("Unsupported archive header version: " & ver, New NotSupportedException("Unsupported header version."))
                ' Returns with error
                hasError = True
                GoTo EndReturn
            End If

            ' 4.3) Plaintext length of the header
            Dim headerLen As UInt32 = br.ReadUInt32()

            ' 4.4) number of header entries
            Dim entryCount As UInt32 = br.ReadUInt32()

            ' 4.5) Data area usage
            _dataEndUsed = br.ReadInt64()
            ' A stored end beyond the real file length is clamped, so DataUsed and the space check
            ' in AddFile never count bytes past the end of the file.
            If _dataEndUsed > _totalSize Then _dataEndUsed = _totalSize

            ' 4.6) Obfuscation flag
            If ms.Position < ms.Length Then
                Dim flag As Byte = br.ReadByte()
                _isObfuscated = (flag <> 0)

            Else
                _isObfuscated = False
            End If

            ' 4.7) Check header length
            If headerLen > plain.Length Then
                RaiseEvent ArchiveError("Corrupted archive header length mismatch.", New InvalidDataException("Corrupted header."))
                ' Returns with error
                hasError = True
                GoTo EndReturn
            End If

            ' 5) Loop Read all headers 
            ' Uses the entry count to write and read exactly N entries
            For i As Integer = 0 To CInt(entryCount - 1)
                ' If we are at the end of the plaintext or near headerLen,
                ' we immediately interrupt to avoid "phantom" entries
                If ms.Position >= headerLen Then Exit For

                ' 5.1) Read an entry from the header
                Dim rState As EntryState = CType(br.ReadByte(), EntryState)
                ' Fields are read in the order SaveHeaderInternal writes them. A plaintext cut
                ' short makes the reader throw EndOfStreamException, which the generic catch
                ' reports.
                Dim nameLen As UInt16 = br.ReadUInt16()
                Dim nameBytes() As Byte = If(nameLen > 0, br.ReadBytes(CInt(nameLen)), New Byte() {})

                Dim offset As Long = br.ReadInt64()
                Dim length As Long = br.ReadInt64()
                Dim allocLength As Long = br.ReadInt64()
                Dim createdUtc As Long = br.ReadInt64()
                Dim modifiedUtc As Long = br.ReadInt64()

                Dim fileNonce() As Byte = br.ReadBytes(16)

                ' 5.2) Insert the read entry into the memory header
                Dim fe As New FileEntry With {
                .State = rState,
                .NameUtf8 = nameBytes,
                .Offset = offset,
                .Length = length,
                .AllocLength = allocLength,
                .CreatedUtc = createdUtc,
                .ModifiedUtc = modifiedUtc,
                .Nonce = fileNonce
            }
                _headerEntries.Add(fe)
            Next

            ' Set file stream status
            Status = 1

        Catch ex As System.Security.Cryptography.CryptographicException
            hasError = True
            RaiseEvent ArchiveError("Decryption failed: wrong password or corrupted archive header.", ex)
        Catch ex As IOException
            hasError = True
            RaiseEvent ArchiveError("I/O error while loading archive header.", ex)
        Catch ex As Exception
            hasError = True
            RaiseEvent ArchiveError("Unexpected error while loading archive header.", ex)
        Finally
            If br IsNot Nothing Then
                Try : br.Close() : Catch : End Try
            End If
            If ms IsNot Nothing Then
                Try : ms.Close() : Catch : End Try
            End If
            If gcm IsNot Nothing Then
                Try : gcm.Dispose() : Catch : End Try
            End If
            ' Set the function result
            If hasError = False Then
                Resultstatus = True
            Else
                Resultstatus = False
            End If
        End Try
' Every GoTo above leaves the Try block, so Finally has already run and set Resultstatus from
' hasError by the time this label returns it.
EndReturn:
        Return Resultstatus
    End Function


    ''' <summary> PBKDF2-SHA256 key derivation. </summary>
    Private Function DeriveKey(
    password As String,
    salt() As Byte,
    keyLen As Integer
) As Byte()
        ' The iteration count and hash are not stored in the container, so changing PBKDF2_ITERS
        ' or SHA256 makes every existing container fail the header tag check. The 32-byte key
        ' gives AES-256 and is shared by the GCM header and by each file's CTR stream.
        Return New System.Security.Cryptography.Rfc2898DeriveBytes(
                 password, salt, PBKDF2_ITERS,
                 System.Security.Cryptography.HashAlgorithmName.SHA256).GetBytes(keyLen)
    End Function

    ''' <summary> Builds the full destination path for extraction, replicating the logical path (drive removed). </summary>
    Private Function BuildDestPath(sPathLogical As String, sPathDest As String) As String
        ' GetFullPath resolves a rootless name against the process current directory and collapses
        ' '.' and '..' segments before the root is cut off. Example: 'C:\Data\x.txt' with
        ' destination 'D:\Out' gives 'D:\Out\Data\x.txt'.
        Dim absPath = Path.GetFullPath(sPathLogical)
        Dim root = Path.GetPathRoot(absPath)
        Dim rel = absPath.Substring(root.Length)
        Dim sPathComplete As String = Path.Combine(sPathDest, rel)
        Dim dir = Path.GetDirectoryName(sPathComplete)
        If Not Directory.Exists(dir) Then Directory.CreateDirectory(dir)
        Return sPathComplete
    End Function

    ''' <summary> Finds an active file by logical name (UTF-8) inside headerEntries. </summary>
    Private Function FindByName(name As String) As FileEntry
        For Each fe In _headerEntries
            If fe.State = EntryState.Active Then
                Dim s As String = ""
                Try
                    If fe.NameUtf8 IsNot Nothing AndAlso fe.NameUtf8.Length > 0 Then
                        s = System.Text.Encoding.UTF8.GetString(fe.NameUtf8)
                    End If
                Catch
                    s = ""
                End Try

                ' Ordinal, case-insensitive comparison of names as stored, with no path
                ' normalization.
                If String.Equals(s, name, StringComparison.OrdinalIgnoreCase) Then
                    Return fe
                End If
            End If
        Next
        Return Nothing
    End Function

    ''' <summary> Aligns a value to the next multiple of 'align'. </summary>
    Private Function AlignUp(value As Long, align As Long) As Long
        ' Example with align 4096: 1 gives 4096, 4096 stays 4096, 10,000 gives 12,288, and 0 stays
        ' 0. Offsets are _dataStart plus multiples of ALIGN, so they are aligned in the file only
        ' when _headerSize is.
        Return ((value + align - 1) \ align) * align
    End Function

#End Region

#Region " Structure "
    ''' <summary> File data (state, name, offsets, sizes, timestamps, nonce). </summary>
    Private Class FileEntry
        ''' <summary>
        ''' Offset is absolute within the container file. Length is the real file size and
        ''' AllocLength the reserved size, with AllocLength never below Length.
        ''' </summary>
        Public Property State As EntryState
        Public Property NameUtf8 As Byte()
        Public Property Offset As Long
        Public Property Length As Long
        Public Property AllocLength As Long
        Public Property CreatedUtc As Long
        Public Property ModifiedUtc As Long
        Public Property Nonce As Byte() = New Byte(15) {}
    End Class

    ''' <summary> File state (Active, Deleted). </summary>
    Private Enum EntryState As Byte
        ''' <summary>
        ''' These byte values are stored in the header, so renumbering them breaks existing
        ''' containers.
        ''' </summary>
        Active = 1
        Deleted = 2
    End Enum

#End Region

#Region "Manipulation Archive"

    ''' <summary>
    ''' Extracts a file from the container to a specified destination path.
    ''' </summary>
    Public Sub ExtractFileToDisk(logicalName As String, outputPath As String)
        Dim fe As FileEntry = Nothing
        Dim fs As FileStream = Nothing
        Dim aesCtr As AesCtrCryptoStream = Nothing
        Try
            ' 1) Find the FileEntry
            fe = FindByName(logicalName)
            ' FindByName returns only Active entries, so no separate state check is needed.
            If fe Is Nothing Then
                RaiseEvent ArchiveError("File not found in archive: " & logicalName, New FileNotFoundException("File not found."))
                Return
            End If


            ' 2) Initialize CTR with the stored file Nonce
            _fs.Position = fe.Offset
            aesCtr = New AesCtrCryptoStream()
            aesCtr.InitRawKey(_masterKey, fe.Nonce)

            ' 4) Loop read / decrypt / write directly to disk
            Dim buf(0 To _ioBufferSize - 1) As Byte
            ' Unlike ExtractFile, outputPath is used as given: no folders are created, and
            ' progress is reported only once, after the loop.
            Dim remaining As Long = fe.Length

            ' 5) Open the file
            fs = New FileStream(outputPath, FileMode.Create, FileAccess.Write, FileShare.None)

            While remaining > 0
                Dim blk As Integer = CInt(Math.Min(remaining, buf.Length))
                Dim read As Integer = _fs.Read(buf, 0, blk)
                If read <= 0 Then Exit While

                aesCtr.CryptArray(buf, read)
                fs.Write(buf, 0, read)

                remaining -= read
                If b_stop_process Then Exit While

            End While

            ' 7) Final event
            RaiseEvent FileStatus(outputPath, Path.GetFileName(logicalName), fe.Length, 0D, "EXD")

        Catch ex As IOException
            RaiseEvent ArchiveError("I/O error while extracting file '" & logicalName & "' to disk.", ex)
            Status = 0
        Catch ex As System.Security.Cryptography.CryptographicException
            RaiseEvent ArchiveError("Decryption error while extracting '" & logicalName & "'. Possibly wrong password or corrupted file.", ex)
            Status = 0
        Catch ex As Exception
            RaiseEvent ArchiveError("Unexpected error while extracting file '" & logicalName & "'.", ex)
            Status = 0
        Finally
            ' 8) Cleanup
            If fs IsNot Nothing Then
                Try : fs.Close() : Catch : End Try
            End If
            If aesCtr IsNot Nothing Then
                Try : aesCtr.Dispose() : Catch : End Try
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Compacts the archive by copying only the active data into another container
    ''' and rewriting its encrypted header.
    ''' </summary>
    Public Function CompaqArchive(src As EncryptedContainer, dest As EncryptedContainer) As Boolean
        ' Both containers must already be open with their own keys. dest is filled by appending
        ' after its current _dataEndUsed, and events are raised on this instance, whichever of src
        ' and dest it is.
        Try
            ' Conta il totale di fileAttivi per il PBar globale
            Dim totalFiles As Integer = src.ListFiles().Count
            Dim processed As Integer = 0
            ' Status 3 marks both containers busy. Every exit path below resets dest, while only
            ' success or a stop resets src to 1.
            src.Status = 3
            dest.Status = 3
            ' Propaga lo stato di obfuscazione dalla sorgente al dest
            dest._isObfuscated = src._isObfuscated
            For Each fe As FileEntry In src._headerEntries
                If fe.State = EntryState.Active Then
                    ' Prepara il nuovo FileEntry in dest.headerEntries, in append sequenziale
                    Dim name = System.Text.Encoding.UTF8.GetString(fe.NameUtf8)
                    Dim newStart = dest._dataEndUsed
                    ' Files are packed back to back from dest's current end, so Deleted slots and
                    ' their padding in src are not carried over.
                    Dim newAlloc = AlignUp(fe.Length, EncryptedContainer.ALIGN)
                    dest._dataEndUsed += newAlloc
                    ' Space is checked after _dataEndUsed has been advanced, against dest's fixed
                    ' length.
                    If dest._dataEndUsed > dest._totalSize Then
                        RaiseEvent ArchiveError("Not enough space in destination archive while compacting.", New IOException("Insufficient destination space."))
                        dest.Status = 0
                        Return False
                    End If

                    ' Crea FileEntry in dest
                    Dim newFe As New FileEntry With {
                    .State = EntryState.Active,
                    .NameUtf8 = System.Text.Encoding.UTF8.GetBytes(name),
                    .Offset = newStart,
                    .Length = fe.Length,
                    .AllocLength = newAlloc,
                    .CreatedUtc = fe.CreatedUtc,
                    .ModifiedUtc = fe.ModifiedUtc,
                    .Nonce = New Byte(15) {}
                }

                    ' Genera e assegna un nuovo Nonce casuale
                    RandomNumberGenerator.Fill(newFe.Nonce)

                    ' Inizializza flussi CTR: decrittazione e cifratura
                    Dim aesSrc As New AesCtrCryptoStream()
                    ' Each file is decrypted with src's key and nonce and re-encrypted with dest's
                    ' key and a fresh nonce, so the two containers may have different passwords.
                    Dim aesDst As New AesCtrCryptoStream()
                    aesSrc.InitRawKey(src._masterKey, fe.Nonce)
                    aesDst.InitRawKey(dest._masterKey, newFe.Nonce)
                    ' Posiziona i flussi sui file data correttamente
                    src._fs.Position = fe.Offset
                    dest._fs.Position = newStart
                    ' Copia e ricifra con CTR per ogni file attivo
                    Dim buf(src._ioBufferSize - 1) As Byte
                    Dim remaining As Long = fe.Length
                    While remaining > 0
                        Dim blk = CInt(Math.Min(remaining, buf.Length))
                        Dim read = src._fs.Read(buf, 0, blk)
                        If read <= 0 Then Exit While
                        ' Both keystreams advance by the same count on the same buffer, which ends
                        ' up holding dest's ciphertext.
                        aesSrc.CryptArray(buf, read)
                        aesDst.CryptArray(buf, read)
                        dest._fs.Write(buf, 0, read)
                        remaining -= read
                        ' Evento di progresso per singolo file
                        RaiseEvent FileStatus("", name, fe.Length, remaining, "DEF")
                        mFunctions.WaitForProcess(1)
                        ' Returning here skips dest.SaveHeaderInternal, so the files copied so far
                        ' are not recorded in dest's stored header.
                        If dest.StopProcess Or src.StopProcess Then
                            src.Status = 1
                            dest.Status = 1
                            Return False
                        End If
                    End While
                    aesSrc.Dispose()
                    aesDst.Dispose()
                    ' Aggiungi il nuovo file entry al container di destinazione
                    dest._headerEntries.Add(newFe)

                    ' Evento di progresso globale
                    processed += 1
                    ' Only reached when at least one active file exists, so totalFiles is never 0
                    ' here.
                    RaiseEvent ArchStatus(CDec(processed / totalFiles * 100), "DEF")
                    mFunctions.WaitForProcess(1)
                End If
            Next
            ' Finalizza: salva header
            dest.SaveHeaderInternal()
            ' SaveHeaderInternal reports its own failure on dest and sets dest's Status to 0.
            If dest.Status = 0 Then Return False
            ' dest's header is written once, after all files are copied, and src's header is not
            ' touched.
            src.Status = 1
            dest.Status = 1
            Return True
        Catch ex As IOException
            RaiseEvent ArchiveError("I/O error during archive compaction.", ex)
            dest.Status = 0
            Return False
        Catch ex As System.Security.Cryptography.CryptographicException
            RaiseEvent ArchiveError("Encryption error during archive compaction.", ex)
            dest.Status = 0
            Return False
        Catch ex As Exception
            RaiseEvent ArchiveError("Unexpected error during archive compaction.", ex)
            dest.Status = 0
            Return False
        End Try
    End Function

    Public Function GetUsageInfo() As (Total As Long, Used As Long, Free As Long, Current As Long)
        ' 1) Capacità totale e usata della data area (ignora header + BOOT_SIZE)
        Dim Total As Long = Math.Max(0L, _totalSize - _dataStart)
        ' Clamped to 0..Total in case _dataEndUsed lies outside the data area.
        Dim Used As Long = Math.Max(0L, Math.Min(_dataEndUsed - _dataStart, Total))
        Dim Free As Long = Total - Used

        ' 2) Spazio riutilizzabile (Current): somma dei blocchi Deleted
        '    più la coda libera finale della data area.

        Dim Current As Long = 0
        For Each fe In _headerEntries
            If fe.State = EntryState.Deleted AndAlso fe.AllocLength > 0 Then
                ' Deleted slots lie below _dataEndUsed, inside Used. Example: Total 100 MiB and
                ' Used 40 MiB, with 8 MiB in Deleted slots, give Free 60 MiB and Current 68 MiB.
                Current += fe.AllocLength
            End If
        Next

        ' Aggiunge eventuale "coda" libera finale (non ancora utilizzata mai)
        Dim freeTail As Long = Total - Used
        ' freeTail always equals Free.
        If freeTail > 0 Then
            Current += freeTail
        End If
        Return (Total, Used, Free, Current)
    End Function


#End Region
End Class
