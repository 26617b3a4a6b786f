Namespace Passwordstate

Public Class Crypto

    ' Each character of text XOR the key's characters in turn, as two hex digits, so it travels in a URL.
    Public Shared Function XOREncryption(key As String, text As String) As String
        Dim result As String = ""
        For i = 0 To text.Length - 1
            result &= (AscW(text(i)) Xor AscW(key(i Mod key.Length))).ToString("X2")
        Next
        Return result
    End Function

End Class
End Namespace
