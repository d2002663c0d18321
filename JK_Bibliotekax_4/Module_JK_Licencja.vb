''' <summary>
''' Stand-in for the maker's licence check, which cannot be had here. It always answers demo:
''' no key, setting, date or start passes it.
''' </summary>
Public Module Module_JK_Licencja
    Public _Licencja_Wersja As String = "DEMO"
    Public _Licencja_WersjaNr As Integer = 0

    Public Function JK_Czy_Demo() As Boolean
        _Licencja_Wersja = "DEMO"
        _Licencja_WersjaNr = 0
        Return True
    End Function
End Module
