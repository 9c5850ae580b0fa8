' STAND-IN for System.Security.Cryptography.AesGcm, whose Mono version throws
' PlatformNotSupportedException and has no (key, tagSize) constructor. The work is handed to the
' BouncyCastle.Cryptography package (AES engine in GCM mode). Only the members that
' EncryptedContainer calls are here.
Imports Org.BouncyCastle.Crypto
Imports Org.BouncyCastle.Crypto.Engines
Imports Org.BouncyCastle.Crypto.Modes
Imports Org.BouncyCastle.Crypto.Parameters

Namespace Global.System.Security.Cryptography

    Public NotInheritable Class AesGcm
        Implements IDisposable

        Private ReadOnly _key As Byte()
        Private ReadOnly _tagSize As Integer

        Public Sub New(key As Byte(), tagSize As Integer)
            _key = CType(key.Clone(), Byte())
            _tagSize = tagSize
        End Sub

        Public Sub Encrypt(nonce As Byte(), plaintext As Byte(), ciphertext As Byte(), tag As Byte())
            Dim output As Byte() = Run(True, nonce, plaintext)
            Array.Copy(output, 0, ciphertext, 0, plaintext.Length)
            Array.Copy(output, plaintext.Length, tag, 0, _tagSize)
        End Sub

        ''' <summary> A failed tag check throws CryptographicException, as the framework's class does. </summary>
        Public Sub Decrypt(nonce As Byte(), ciphertext As Byte(), tag As Byte(), plaintext As Byte())
            Dim input(ciphertext.Length + _tagSize - 1) As Byte
            Array.Copy(ciphertext, input, ciphertext.Length)
            Array.Copy(tag, 0, input, ciphertext.Length, _tagSize)
            Try
                Dim output As Byte() = Run(False, nonce, input)
                Array.Copy(output, plaintext, output.Length)
            Catch ex As InvalidCipherTextException
                Throw New CryptographicException("The computed authentication tag did not match the input authentication tag.", ex)
            End Try
        End Sub

        Private Function Run(forEncryption As Boolean, nonce As Byte(), input As Byte()) As Byte()
            Dim gcm As New GcmBlockCipher(New AesEngine())
            gcm.Init(forEncryption, New AeadParameters(New KeyParameter(_key), _tagSize * 8, nonce))
            Dim output(gcm.GetOutputSize(input.Length) - 1) As Byte
            Dim len As Integer = gcm.ProcessBytes(input, 0, input.Length, output, 0)
            gcm.DoFinal(output, len)
            Return output
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            Array.Clear(_key, 0, _key.Length)
        End Sub

    End Class

End Namespace
