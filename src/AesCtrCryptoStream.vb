Imports System.Security.Cryptography

''' <summary>
''' AES-CTR keystream on the framework's Aes (ECB on the counter blocks). The 16-byte nonce is the
''' first counter block and is incremented as a big-endian number for each following block. The
''' stream goes on across calls, so the chunk sizes used to encrypt and decrypt may differ.
''' </summary>
Public Class AesCtrCryptoStream
    Implements IDisposable

    Private Const BLOCK As Integer = 16

    Private _aes As Aes
    Private _encryptor As ICryptoTransform
    Private _counter(BLOCK - 1) As Byte
    Private _counterBlocks(64 * 1024 - 1) As Byte
    Private _keystream(64 * 1024 - 1) As Byte
    Private _keyPos As Integer = _keystream.Length

    ''' <summary> Sets the 32-byte master key and the per-file nonce (first counter block). </summary>
    Public Sub InitRawKey(key As Byte(), nonce As Byte())
        _aes = Aes.Create()
        _aes.Mode = CipherMode.ECB
        _aes.Padding = PaddingMode.None
        _aes.Key = key
        _encryptor = _aes.CreateEncryptor()
        Array.Copy(nonce, _counter, BLOCK)
        _keyPos = _keystream.Length
    End Sub

    ''' <summary> XORs the keystream into the first "count" bytes of buf, in place. </summary>
    Public Sub CryptArray(buf As Byte(), count As Integer)
        For i As Integer = 0 To count - 1
            If _keyPos = _keystream.Length Then NextKeystream()
            buf(i) = buf(i) Xor _keystream(_keyPos)
            _keyPos += 1
        Next
    End Sub

    ''' <summary> Encrypts the next run of counter blocks into _keystream. </summary>
    Private Sub NextKeystream()
        For b As Integer = 0 To _counterBlocks.Length - BLOCK Step BLOCK
            Array.Copy(_counter, 0, _counterBlocks, b, BLOCK)
            For j As Integer = BLOCK - 1 To 0 Step -1
                _counter(j) = CByte((_counter(j) + 1) And &HFF)
                If _counter(j) <> 0 Then Exit For
            Next
        Next
        _encryptor.TransformBlock(_counterBlocks, 0, _counterBlocks.Length, _keystream, 0)
        _keyPos = 0
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If _encryptor IsNot Nothing Then _encryptor.Dispose()
        If _aes IsNot Nothing Then _aes.Dispose()
        _encryptor = Nothing
        _aes = Nothing
    End Sub

End Class
