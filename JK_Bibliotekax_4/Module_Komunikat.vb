Public Module Module_Komunikat
    ''' <summary>
    ''' Shows _Tresc in a modal message, with "||" as line breaks. With _Odliczaj it closes itself
    ''' after _Sekundy seconds, returning _Domyslny; its OK button closes it earlier. The arguments
    ''' _Typ, _Tresc2, _Przyciski, _Plik, _Opcja, _X, _Y, _Obraz and _Rozmiar are not needed by
    ''' this message and keep their places.
    ''' </summary>
    Public Function JK_Komunikat(_Typ As Integer, _Sekundy As Integer, _Tytul As String, _Tresc As String, _Tresc2 As String, _Przyciski As Integer, _Plik As String, _Opcja As Integer, _Odliczaj As Boolean, _X As Integer, _Domyslny As DialogResult, _Y As Integer, _Obraz As String, _Rozmiar As Integer, _Wlasciciel As Form) As DialogResult
        Using f As New Form, t As New Timer
            f.Text = _Tytul
            f.Size = New Size(420, 200)
            f.StartPosition = FormStartPosition.CenterScreen
            Dim b As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Dock = DockStyle.Bottom}
            f.Controls.Add(New Label With {.Text = _Tresc.Replace("||", vbCrLf), .Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter})
            f.Controls.Add(b)
            f.AcceptButton = b
            AddHandler t.Tick, Sub()
                                   f.DialogResult = _Domyslny
                               End Sub
            t.Interval = Math.Max(_Sekundy, 1) * 1000
            t.Enabled = _Odliczaj
            Return f.ShowDialog(_Wlasciciel)
        End Using
    End Function
End Module
