Imports System.Security.Cryptography
Imports System.IO
Imports System.ComponentModel


Namespace Internal
''' <summary>Simply use DESCryptoServiceProvider to decrypt the embed license stream</summary>
Public Class MyLicenseProvider
    Inherits ServerLicenseProvider
    ' The same bytes serve as the encryption key
    ' and as the initialization vector.
    Private ReadOnly encryptionKeyBytes() As Byte = { _
   0, 0, 0, 0, 0, _
   0, 0, 0 _
}

    ''' <summary>
    ''' Decrypt a License data
    ''' </summary>
    Protected Overrides Function GetLicenseDataStream(ByVal type As Type) As Stream
        Dim stream As Stream = MyBase.GetLicenseDataStream(type)

        If stream Is Nothing Then
            Return Nothing
        Else
            ' Create an instance of DESCryptoServiceProvider
            With New DESCryptoServiceProvider()
                .Key = encryptionKeyBytes
                .IV = encryptionKeyBytes
                Return New CryptoStream(stream, .CreateDecryptor, System.Security.Cryptography.CryptoStreamMode.Read)
            End With
        End If
    End Function ' GetLicenseDataStream
End Class
End Namespace
