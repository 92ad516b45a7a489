Option Strict Off

Imports System.IO
Imports System.Security.Cryptography

''' <summary>
''' Decrypts a file with AES by streaming its bytes through a write-mode CryptoStream into a newly
''' created output file.
''' </summary>
Module Decryption
    ''' <summary>
    ''' Created once when the module loads and shared by every call.
    ''' </summary>
    Dim mAes As Aes = Aes.Create
    Public Sub DecryptXML(ByVal strInputFile As String, ByVal strOutputFile As String)

        ' A 32-byte key selects AES-256, and the IV is one 16-byte AES block.
        Dim key() As Byte = New Byte(31) {}
        Dim IV() As Byte = New Byte(15) {}
        'Create an ICryptoTransform that can be used to decrypt the data
        Dim aesdecrypt As ICryptoTransform = mAes.CreateDecryptor(key, IV)

        Using fsread As New FileStream(strInputFile, FileMode.Open, FileAccess.Read)
            Using fswrite As New FileStream(strOutputFile, FileMode.Create, FileAccess.Write)
                ' Bytes written here are decrypted and passed on to fswrite.
                Dim decryptStream As New CryptoStream(fswrite, aesdecrypt, CryptoStreamMode.Write)
                Dim bytearrayinput(1023) As Byte
                Dim numBytesRead As Integer = 0
                Dim lngTtlRead As Long = 0

                ' Copies 1024-byte chunks until the running total reaches the input length;
                ' numBytesRead limits the last, shorter chunk.
                Do Until lngTtlRead >= fsread.Length
                    numBytesRead = fsread.Read(bytearrayinput, 0, 1024)
                    decryptStream.Write(bytearrayinput, 0, numBytesRead)
                    lngTtlRead = lngTtlRead + numBytesRead
                Loop
                ' Closing the CryptoStream first flushes the final block before the file streams
                ' close.
                decryptStream.Close()
                decryptStream.Dispose()
                fsread.Close()
                fsread.Dispose()
                fswrite.Close()
                fswrite.Dispose()
            End Using
        End Using

    End Sub

End Module
