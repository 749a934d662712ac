' Stand-in for the user-key decoder, which can't be had on this machine. It decodes nothing:
' DecryptString fails as a missing decoder does, so the user-key check keeps refusing.
Public Class EncDec
    Public Sub DecryptString(ByRef sText As String)
        Throw New NotSupportedException("The key decoder (EncryptDecryptRCW) is not installed.")
    End Sub
End Class
