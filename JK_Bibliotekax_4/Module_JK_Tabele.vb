Imports System.Data.SqlClient

''' <summary>
''' The connection to the company database and the calls that send SQL over it. The SQL is sent as
''' given. In both calls _Pokaz_Blad shows a failure's message even when
''' JK_Module1._Bledy_Do_Komunikatu is off, and _Czas is the command time-out in seconds, 0 for the
''' default.
''' </summary>
Public Module Module_JK_Tabele
    Public _Wspolpraca_Z_Optima As Boolean
    Public _Sprawdzac_Wersje As Boolean
    Public _Connection As SqlConnection
    ''' <summary>The connected form, whose status bar shows the failures.</summary>
    Public _Form As Form_Pusta

    ''' <summary>
    ''' Opens the connection kept in the registry as "Polaczenie". Where there is none, or it fails,
    ''' and _Pytaj is set, the user is asked for another; _Zapamietaj keeps the one that worked.
    ''' _Moduly names the Optima modules the program works with. _Form.Tag tells whether it is
    ''' connected.
    ''' </summary>
    Public Sub Ustal_Connection(_Form As Form_Pusta, _Pytaj As Boolean, _Moduly As String, _Zapamietaj As Boolean)
        Module_JK_Tabele._Form = _Form
        Dim _Polaczenie As String = Rejestr_Odczytaj("Polaczenie", False)
        Dim _Blad As String = "Brak połączenia z bazą danych."
        Do
            If _Polaczenie <> "" Then
                Try
                    _Connection = New SqlConnection(_Polaczenie)
                    _Connection.Open()
                    If _Zapamietaj Then Rejestr_Zapisz("Polaczenie", _Polaczenie, False)
                    _Form.Tag = True
                    Exit Sub
                Catch ex As Exception
                    _Blad = ex.Message
                End Try
            End If
            If _Pytaj Then _Polaczenie = InputBox(_Blad & vbCrLf & vbCrLf & "Podaj parametry połączenia z bazą danych:", "Połączenie", _Polaczenie)
        Loop While _Pytaj And _Polaczenie <> ""
        _Form.Tag = False
    End Sub

    Public Function Tabela_Select(_Kolumny As String, _Tabele As String, _Where As String, _Order As String, _Pokaz_Blad As Boolean, _Czas As Integer) As DataTable
        Dim _DT As New DataTable
        Dim _SQL As String = "SELECT " & _Kolumny & " FROM " & _Tabele & " WHERE " & _Where
        If _Order <> "" Then _SQL &= " ORDER BY " & _Order
        Try
            Using _DA As New SqlDataAdapter(Polecenie(_SQL, _Czas))
                _DA.Fill(_DT)
            End Using
        Catch ex As Exception
            Zglos_Blad(ex.Message, _Pokaz_Blad)
        End Try
        Return _DT
    End Function

    Public Sub Tabela_WykonajPolecenie(_SQL As String, _Pokaz_Blad As Boolean, _Czas As Integer)
        Try
            Polecenie(_SQL, _Czas).ExecuteNonQuery()
        Catch ex As Exception
            Zglos_Blad(ex.Message, _Pokaz_Blad)
        End Try
    End Sub

    Private Function Polecenie(_SQL As String, _Czas As Integer) As SqlCommand
        Polecenie = New SqlCommand(_SQL, _Connection)
        If _Czas > 0 Then Polecenie.CommandTimeout = _Czas
    End Function
End Module
