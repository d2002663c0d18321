''' <summary>
''' Where the message of a failed database call goes: the log file beside the program, the status
''' bar of the connected form, and a message.
''' </summary>
Public Module JK_Module1
    Public _Bledy_Do_Logu As Boolean = True
    Public _Bledy_Do_Statusu As Boolean = True
    Public _Bledy_Do_Komunikatu As Boolean = True

    Public ReadOnly Property Plik_Logu As String
        Get
            Return IO.Path.Combine(IO.Path.GetDirectoryName(GetType(JK_Module1).Assembly.Location), "JK_Bledy.log")
        End Get
    End Property

    ''' <summary>_Pokaz shows the message even when _Bledy_Do_Komunikatu is off.</summary>
    Public Sub Zglos_Blad(_Blad As String, _Pokaz As Boolean)
        If _Bledy_Do_Logu Then IO.File.AppendAllText(Plik_Logu, Format(Now, "yyyy-MM-dd HH:mm:ss") & " ; " & _Blad & vbCrLf)
        If _Bledy_Do_Statusu AndAlso _Form IsNot Nothing Then _Form.TSL_Status.Text = _Blad
        If _Bledy_Do_Komunikatu Or _Pokaz Then JK_Komunikat(1, 20, "Błąd", _Blad, "", 1, "", 0, True, -1, DialogResult.OK, -1, "", 0, _Form)
    End Sub
End Module
