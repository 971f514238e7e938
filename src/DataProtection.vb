Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Protects saved connection strings with the Data Protection API, for the current user or machine.
''' </summary>
Public Module DataProtection
    Public Function ProtectString(ByVal text As String, ByVal scope As DataProtectionScope) As String
        Return Convert.ToBase64String(ProtectedData.Protect(Encoding.UTF8.GetBytes(text), Nothing, scope))
    End Function

    Public Function UnprotectString(ByVal protectedText As String, ByVal scope As DataProtectionScope) As String
        Return Encoding.UTF8.GetString(ProtectedData.Unprotect(Convert.FromBase64String(protectedText), Nothing, scope))
    End Function
End Module
