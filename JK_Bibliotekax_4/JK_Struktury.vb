Namespace JK_Struktury
    ''' <summary>
    ''' The program's additional settings by name. Each is kept in the registry and edited in the
    ''' options panel of Form_Pusta.
    ''' </summary>
    Public Class MyApp_Par_Dodatkowe_Class
        Inherits Dictionary(Of String, Par_Dodatkowy)

        Public Shared MyApp_Par_Dodatkowe As New MyApp_Par_Dodatkowe_Class

        Public Class Par_Dodatkowy
            Public Enum MyApp_Par_Dodatkowe_Enum_Typ_Elementow
                TextBox
                ComboBox
            End Enum

            Public Nazwa As String
            Public Opis As String
            Public Typ As MyApp_Par_Dodatkowe_Enum_Typ_Elementow
            Public Elementy As String()
        End Class

        ''' <summary>
        ''' Registers a setting, or registers it anew under the same name. The default is written
        ''' to the registry only when the value is absent there.
        ''' </summary>
        Public Sub AddNew(_Nazwa As String, _Domyslna As String, Optional _Opis As String = "", Optional _Typ As Par_Dodatkowy.MyApp_Par_Dodatkowe_Enum_Typ_Elementow = Par_Dodatkowy.MyApp_Par_Dodatkowe_Enum_Typ_Elementow.TextBox, Optional _Elementy As String() = Nothing)
            Me(_Nazwa) = New Par_Dodatkowy With {.Nazwa = _Nazwa, .Opis = _Opis, .Typ = _Typ, .Elementy = _Elementy}
            If Not JK_Rejestry.Rejestr_Czy_jest(_Nazwa, False) Then JK_Rejestry.Rejestr_Zapisz(_Nazwa, _Domyslna, False)
        End Sub
    End Class
End Namespace
