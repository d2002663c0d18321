Imports System.Security.Cryptography

Public Module Module_JK_Funkcje
    ''' <summary>The text ending with _Znak, which is appended when it is missing.</summary>
    Public Function JK_LastChar(_Tekst As String, _Znak As String) As String
        Return IIf(_Tekst.EndsWith(_Znak), _Tekst, _Tekst & _Znak)
    End Function

    ''' <summary>
    ''' With _Ukryj, a keyed one-way hash of the text (HMAC-SHA256 with _Klucz, in Base64);
    ''' without it, the text unchanged.
    ''' </summary>
    Public Function JK_Kr(_Tekst As String, _Ukryj As Boolean, _Klucz As String) As String
        If Not _Ukryj Then Return _Tekst
        Using h As New HMACSHA256(Text.Encoding.UTF8.GetBytes(_Klucz))
            Return Convert.ToBase64String(h.ComputeHash(Text.Encoding.UTF8.GetBytes(_Tekst)))
        End Using
    End Function
End Module
