Imports Microsoft.Win32

''' <summary>
''' The program's settings in its own registry key, HKEY_CURRENT_USER\Software\ProductName.
''' _Maszyna = True uses HKEY_LOCAL_MACHINE instead.
''' </summary>
Public Module JK_Rejestry
    ''' <summary>
    ''' CreateSubKey opens the key, or creates it when it is absent, so it never returns an empty
    ''' key to the callers. Each caller disposes it.
    ''' </summary>
    Private Function Klucz(_Maszyna As Boolean) As RegistryKey
        Return IIf(_Maszyna, Registry.LocalMachine, Registry.CurrentUser).CreateSubKey("Software\" & Application.ProductName)
    End Function

    Public Sub Rejestr_Zapisz(_Nazwa As String, _Wartosc As Object, _Maszyna As Boolean)
        Using k As RegistryKey = Klucz(_Maszyna)
            ' CStr stores every value as text, so an Integer 5 reads back as "5".
            k.SetValue(_Nazwa, CStr(_Wartosc))
        End Using
    End Sub

    Public Function Rejestr_Czy_jest(_Nazwa As String, _Maszyna As Boolean) As Boolean
        Using k As RegistryKey = Klucz(_Maszyna)
            Return k.GetValue(_Nazwa) IsNot Nothing
        End Using
    End Function

    Public Function Rejestr_Odczytaj(_Nazwa As String, _Maszyna As Boolean) As Object
        Using k As RegistryKey = Klucz(_Maszyna)
            ' The default "" makes an absent value read as an empty string instead of Nothing.
            Return k.GetValue(_Nazwa, "")
        End Using
    End Function
End Module
