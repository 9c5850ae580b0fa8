Imports System.IO
Imports Xunit

Public Class ShellDocTests

    <Fact>
    Public Sub ShellDocHandsTheAddressToTheOpener()
        ' An xdg-open of the test's own, first on PATH, records what it receives.
        Dim bin As String = Path.Combine(Path.GetTempPath(), "fbkr-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(bin)
        ' The script writes its first argument to a file, quoted and without a newline. The file
        ' must then match the address character for character, including & and %20.
        File.WriteAllText(Path.Combine(bin, "xdg-open"), "#!/bin/sh" & vbLf & "printf '%s' ""$1"" > """ & bin & "/opened""" & vbLf)
        Process.Start("chmod", "+x " & Path.Combine(bin, "xdg-open")).WaitForExit()
        Dim oldPath As String = Environment.GetEnvironmentVariable("PATH")
        Environment.SetEnvironmentVariable("PATH", bin & ":" & oldPath)
        Try
            Dim address As String = "https://www.devsite.example/develope/filebunker/lic/lic1.html?a=1&b=%20"
            ' A result above 32 counts as success, following the ShellExecute convention for
            ' return values.
            Assert.True(mFunctions.ShellDoc(address) > 32)
            Assert.Equal(address, File.ReadAllText(Path.Combine(bin, "opened")))
        Finally
            ' PATH is restored in Finally, so later tests never find this script first.
            Environment.SetEnvironmentVariable("PATH", oldPath)
            Directory.Delete(bin, True)
        End Try
    End Sub

End Class
