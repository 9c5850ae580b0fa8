' Plain mutable record of an entry's name, size, offset and two timestamps, with no validation.
Imports System.CodeDom.Compiler
Imports Microsoft.Win32

Public Class ContainerFileInfo
    Property Name As String
    Property Size As Long
    Property Offset As Long
    Property CreatedUtc As DateTime
    Property ModifiedUtc As DateTime
End Class
