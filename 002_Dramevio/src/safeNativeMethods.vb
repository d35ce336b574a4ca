Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' gdi32 BitBlt (copies a picture box to a bitmap) and DPAPI encryption of the saved server list:
''' Base64 text, so it survives the UTF-16 file it is written to.
''' </summary>
Public Class safeNativeMethods
    Public Enum TernaryRasterOperations As Integer
        SRCCOPY = &HCC0020
    End Enum

    Public Enum KeyType
        MachineKey
    End Enum

    <DllImport("gdi32.dll")> _
    Public Shared Function BitBlt(ByVal hdcDest As IntPtr, ByVal nXDest As Integer, ByVal nYDest As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer, ByVal hdcSrc As IntPtr, ByVal nXSrc As Integer, ByVal nYSrc As Integer, ByVal dwRop As TernaryRasterOperations) As <MarshalAs(UnmanagedType.Bool)> Boolean
    End Function

    ''' <summary>MachineKey: any user of this machine can decrypt (DataProtectionScope.LocalMachine).</summary>
    Public Shared Function Encrypt(ByVal keyType As KeyType, ByVal plainText As String) As String
        Return Convert.ToBase64String(ProtectedData.Protect(Encoding.UTF8.GetBytes(plainText), Nothing, DataProtectionScope.LocalMachine))
    End Function

    ''' <summary>Returns "" (and logs) when the text is not something Encrypt wrote on this machine.</summary>
    Public Shared Function Decrypt(ByVal cipherText As String) As String
        Try
            Return Encoding.UTF8.GetString(ProtectedData.Unprotect(Convert.FromBase64String(cipherText.Trim()), Nothing, DataProtectionScope.LocalMachine))
        Catch ex As CryptographicException
            ErrHandler(ex, "Decrypt")
        Catch ex As FormatException
            ErrHandler(ex, "Decrypt")
        End Try
        Return String.Empty
    End Function
End Class
