' Provides the shared helpers for the application. Main refuses to start when another process has
' the same name, and otherwise passes fArchContent to Application.Run. Win32 calls made through
' Declare change a window's z-order, fetch file-type icons and open documents through the shell.
' LoadExtensionIcons must run before GetIconIndexByExtension can return anything but -1, because
' the lookup only reads the IconCache that LoadExtensionIcons fills. Other routines append errors
' to a log beside the executable, attach tooltips through one shared ToolTip, and show message
' boxes titled with the product name.
Imports System.Runtime.InteropServices

Module mFunctions

  REM OTHER ============================================================================

  Public app_name = My.Application.Info.ProductName & " v" & My.Application.Info.Version.ToString

  Private _toolTips As ToolTip
  ''' <summary>
  ''' Pumps the message queue until at least the given number of Stopwatch ticks have passed; these
  ''' are Stopwatch.Frequency units, so the default of 1 returns after a single DoEvents pass.
  ''' </summary>
  Public Sub WaitForProcess(Optional ticks As Long = 1)
    Dim sw As Stopwatch = Stopwatch.StartNew
    Do
      Application.DoEvents()
    Loop Until sw.ElapsedTicks >= ticks
  End Sub

  REM STARTUP ============================================================================

  Public Sub Main()

    If mFunctions.PrevInstance = True Then
      MSG_EXCLAMATION("The application is already active.")
      Exit Sub
    End If

    Application.EnableVisualStyles()
    Application.SetCompatibleTextRenderingDefault(False)
    Application.Run(fArchContent)

  End Sub

  Public Function PrevInstance() As Boolean

    ' The returned array includes this process, so an upper bound above 0 means at least two
    ' processes share the name.
    If UBound(Process.GetProcessesByName(Process.GetCurrentProcess.ProcessName)) > 0 Then
      PrevInstance = True
    Else
      PrevInstance = False
    End If

  End Function

  #Region "API ============================================================================"

  Private Const SHGFI_ICON As UInt32 = &H100
  Private Const SHGFI_SMALLICON As UInt32 = &H1
  Private Const SHGFI_USEFILEATTRIBUTES As UInt32 = &H10
  Private Const FILE_ATTRIBUTE_NORMAL As UInt32 = &H80

  Private Declare Auto Function SHGetFileInfo _
    Lib "shell32.dll" (
      ByVal pszPath As String, ByVal dwFileAttributes As UInt32, ByRef psfi As SHFILEINFO,
      ByVal cbFileInfo As UInt32, ByVal uFlags As UInt32) As IntPtr

  ''' <summary>
  ''' The SizeConst values fix the inline buffer lengths, so Marshal.SizeOf gives the byte count
  ''' passed as cbFileInfo.
  ''' </summary>
  <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Auto)>
  Private Structure SHFILEINFO
    Public hIcon As IntPtr
    Public iIcon As Integer
    Public dwAttributes As UInt32
    <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=260)> Public szDisplayName As String
    <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=80)> Public szTypeName As String
  End Structure

  Private Const HWND_TOPMOST As Integer = -1
  Private Const HWND_NOTOPMOST As Integer = -2

  Private Const SWP_NOSIZE As UInt32 = 1
  Private Const SWP_NOMOVE As UInt32 = 2
  Private Const SWP_NOACTIVATE As UInt32 = &H10
  Private Const SWP_SHOWWINDOW As UInt32 = &H40

  Private Declare Function SetWindowPos Lib "user32.dll" (
    ByVal hWnd As IntPtr,
    ByVal hWndInsertAfter As IntPtr,
    ByVal X As Integer,
    ByVal Y As Integer,
    ByVal cx As Integer,
    ByVal cy As Integer,
    ByVal uFlags As UInt32
    ) As Boolean

  Private Declare Function ShellExecute Lib "shell32.dll" Alias "ShellExecute" (ByVal hwnd As IntPtr, ByVal lpOperation As String, ByVal lpFile As String, ByVal lpParameters As String, ByVal lpDirectory As String, ByVal nShowCmd As Integer) As IntPtr

  REM System: Se lo script ha fallito, allora prova con shell32.dll , OpenAs_RunDLL
  Private Declare Function GetDesktopWindow Lib "user32.dll" () As IntPtr
  Private Declare Function GetSystemDirectory Lib "kernel32.dll" (ByVal lpBuffer As String, ByVal uSize As Integer) As Integer
  Const SW_SHOWNORMAL As Integer = 1

  Const SE_ERR_NOASSOC As Integer = 31

  Public Sub AlwaysOnTop(ByVal frm As Form, ByVal setOnTop As Boolean, Optional centerOnScreen As Boolean = False)
    Try
      Dim hWndAlign As IntPtr = If(Not setOnTop, HWND_NOTOPMOST, HWND_TOPMOST)
      If centerOnScreen Then
        Dim workingArea As Rectangle = Screen.PrimaryScreen.WorkingArea
        Dim posX As Integer = workingArea.Left + (workingArea.Width - frm.Width) \ 2
        Dim posY As Integer = workingArea.Top + (workingArea.Height - frm.Height) \ 2
        ' SWP_NOSIZE makes the shell ignore the width and height, and SWP_NOACTIVATE leaves focus
        ' where it was; for example, an 800x600 form in a 1920x1040 working area at the origin
        ' lands at 560,220.
        SetWindowPos(frm.Handle, hWndAlign, posX, posY, frm.Width, frm.Height, SWP_NOSIZE Or SWP_NOACTIVATE Or SWP_SHOWWINDOW)
      Else
        ' Passing the current position changes only the z-order.
        SetWindowPos(frm.Handle, hWndAlign, frm.Left, frm.Top, frm.Width, frm.Height, SWP_NOSIZE Or SWP_NOACTIVATE Or SWP_SHOWWINDOW)
      End If
    Catch ex As Exception
      MessageBox.Show("Errore in AlwaysOnTop: " & ex.Message)
    End Try
  End Sub

  #End Region

  #Region "ICON FILE ======================================================================"

  REM Usa una lista immagini (per estensione)
  Public FileIcons As New ImageList() With {
      .ColorDepth = ColorDepth.Depth32Bit,
      .ImageSize = New Size(16, 16)
  }

  ''' <summary>
  ''' Keys are lower-case extensions with a leading dot, and values are positions in FileIcons.
  ''' </summary>
  Public IconCache As New Dictionary(Of String, Integer)

  REM Chiede alla shell la piccola icona di ogni estensione comune
  Public Sub LoadExtensionIcons()
    For Each ext As String In {".txt", ".log", ".doc", ".docx", ".xls", ".xlsx", ".ppt", ".pptx", ".pdf", ".rtf", ".csv", ".xml", ".htm", ".html",
                               ".jpg", ".jpeg", ".png", ".gif", ".bmp", ".mp3", ".wav", ".mp4", ".avi", ".zip", ".rar", ".7z", ".exe", ".dll", ".ini"}
      ' A failing call leaves that extension without an icon and the start goes on.
      Try
        Dim shfi As New SHFILEINFO()
        ' SHGFI_USEFILEATTRIBUTES lets the shell answer from the extension alone, so no file with
        ' that name has to exist.
        SHGetFileInfo(ext, FILE_ATTRIBUTE_NORMAL, shfi, CUInt(Marshal.SizeOf(shfi)), SHGFI_ICON Or SHGFI_SMALLICON Or SHGFI_USEFILEATTRIBUTES)
        If shfi.hIcon <> IntPtr.Zero Then
          FileIcons.Images.Add(Icon.FromHandle(shfi.hIcon).ToBitmap())
          ' The index is the slot just filled, so the third icon added is stored as 2.
          IconCache(ext) = FileIcons.Images.Count - 1
        End If
      Catch ex As Exception
      End Try
    Next
  End Sub

  Public Function GetIconIndexByExtension(ByVal ext As String) As Integer
    If String.IsNullOrWhiteSpace(ext) Then Return -1
    ' Lower-casing lets ".PDF" find ".pdf", but the caller must include the dot; blank or unknown
    ' extensions give -1.
    ext = ext.ToLower()
    If IconCache.ContainsKey(ext) Then
      Return IconCache(ext)
    End If
    Return -1
  End Function

  #End Region

  #Region "ERRORS =========================================================================="

  Public Sub ErrLog(ByVal routineName As String, ByVal ex As Exception)
    Try
      ' The log is appended to, so earlier entries are kept.
      Dim logFile As String = System.Windows.Forms.Application.StartupPath & "\FileBunker_error.log"
      Dim msg As String = Now.ToString("yyyy-MM-dd HH:mm:ss") & vbCrLf &
                          "Routine: " & routineName & vbCrLf &
                          "Errore: " & ex.Message & vbCrLf &
                          "Stack: " & ex.StackTrace & vbCrLf
      ' If any step fails, the error is swallowed, so logging never raises from inside an error
      ' handler.
      Dim nFile As Integer = FreeFile()
      FileOpen(nFile, logFile, OpenMode.Append)
      PrintLine(nFile, msg & vbCrLf & "---------------------------------" & vbCrLf)
      FileClose(nFile)
    Catch
      REM nothing
    End Try
  End Sub

  #End Region

  #Region "TOOLTIPS AND MSGS ==============================================================="

  Public Sub ToolTipText(ByVal ctl As Control, ByVal msg As String)
    Try
      ' The ToolTip is created on the first call and shared afterwards, so calling again for a
      ' control replaces its text; the delays are in milliseconds.
      If _toolTips Is Nothing Then
        _toolTips = New ToolTip()
        _toolTips.AutoPopDelay = 5000
        _toolTips.InitialDelay = 500
        _toolTips.ReshowDelay = 200
        _toolTips.ShowAlways = True
      End If
      _toolTips.SetToolTip(ctl, msg)
    Catch ex As Exception
    End Try
  End Sub

  REM Apre documenti con software esterni
  Public Function ShellDoc(sFile As String, Optional ShowMode As Integer = SW_SHOWNORMAL) As Long

    Dim lngSuccess As IntPtr

    ' Empty strings, not vbNullString: a Declare passes its strings by reference, which Mono's
    ' marshaler cannot do with Nothing. ShellExecute reads "" as no parameters and the current folder.
    lngSuccess = ShellExecute(GetDesktopWindow(), "open", sFile, "", "", ShowMode)

    ' ShellExecute returns 31 when no program is associated with the file; in that case rundll32
    ' runs OpenAs_RunDLL so the user can pick a program.
    If lngSuccess.ToInt64() = SE_ERR_NOASSOC Then
      ' GetSystemDirectory fills the 260-character buffer and returns the number of characters
      ' written, which Substring keeps.
      Dim dir As String = New String(vbNullChar, 260)
      Dim len = GetSystemDirectory(dir, dir.Length)
      dir = dir.Substring(0, len)

      Dim sPath As String = System.IO.Path.Combine(dir, "rundll32.exe")

      lngSuccess = ShellExecute(GetDesktopWindow(), "open", sPath, "shell32.dll,OpenAs_RunDLL " & sFile, dir, ShowMode)
    End If

    ' The raw ShellExecute code is returned; a value above 32 means success.
    Return lngSuccess.ToInt64

  End Function

  Public Function MSG_QUESTION(str_msg As String) As Boolean

    Dim rtn As Windows.Forms.DialogResult = MessageBox.Show(str_msg, Application.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
    If rtn = DialogResult.Yes Then
      MSG_QUESTION = True
    Else
      MSG_QUESTION = False
    End If

  End Function

  Public Sub MSG_CRITICAL(str_msg As String)
    MessageBox.Show(str_msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
  End Sub

  Public Sub MSG_INFORMATION(str_msg As String)
    MessageBox.Show(str_msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
  End Sub
  Public Sub MSG_EXCLAMATION(str_msg As String)
    MessageBox.Show(str_msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
  End Sub

  #End Region

End Module
