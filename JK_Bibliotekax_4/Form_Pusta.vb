Imports JK_Bibliotekax_4.JK_Struktury.MyApp_Par_Dodatkowe_Class

''' <summary>
''' The base form: SS_Gorny opens the options panel, SS_Dolny shows the status. The panel holds an
''' editor for each setting registered with MyApp_Par_Dodatkowe.AddNew, named as the setting.
''' </summary>
Public Class Form_Pusta

    ''' <summary>
    ''' Each opening rebuilds the panel. Disposing a control also removes it from
    ''' _Form_Opcje.Controls, so the control at index 2 changes on every pass. Every control after
    ''' the first two is removed, which drops the labels and editors left by an earlier opening so
    ''' they are not added twice.
    ''' </summary>
    Private Sub TSL_Opcje_Click(sender As Object, e As EventArgs) Handles TSL_Opcje.Click
        Do While _Form_Opcje.Controls.Count > 2
            _Form_Opcje.Controls(2).Dispose()
        Loop
        ' Rows start at y = 32 and are 26 apart, so the third setting sits at y = 84. Its label is
        ' placed 3 pixels lower, at 87.
        Dim y As Integer = 32
        For Each p As Par_Dodatkowy In MyApp_Par_Dodatkowe.Values
            ' Any Typ other than ComboBox gets a TextBox.
            Dim c As Control = If(p.Typ = Par_Dodatkowy.MyApp_Par_Dodatkowe_Enum_Typ_Elementow.ComboBox, New ComboBox, CType(New TextBox, Control))
            If TypeOf c Is ComboBox Then CType(c, ComboBox).Items.AddRange(p.Elementy)
            ' Only the editor gets the setting's name, not its label, so B_Zapisz_Click can find
            ' it with Controls(p.Nazwa).
            c.Name = p.Nazwa
            ' A setting absent from the registry shows as "".
            c.Text = Rejestr_Odczytaj(p.Nazwa, False)
            c.SetBounds(256, y, 250, 20)
            _Form_Opcje.Controls.Add(New Label With {.Text = p.Nazwa, .Bounds = New Rectangle(3, y + 3, 250, 20)})
            _Form_Opcje.Controls.Add(c)
            y += 26
        Next
        _Form_Opcje.Dock = DockStyle.Fill
        _Form_Opcje.Visible = True
        _Form_Opcje.BringToFront()
    End Sub

    Private Sub B_Zapisz_Click(sender As Object, e As EventArgs) Handles B_Zapisz.Click
        For Each p As Par_Dodatkowy In MyApp_Par_Dodatkowe.Values
            ' The lookup needs an editor for every registered setting. This holds only when this
            ' panel was built after the last AddNew.
            Rejestr_Zapisz(p.Nazwa, _Form_Opcje.Controls(p.Nazwa).Text, False)
        Next
        _Form_Opcje.Visible = False
    End Sub

    Private Sub B_Anuluj_Click(sender As Object, e As EventArgs) Handles B_Anuluj.Click
        ' The edits are not written to the registry. The next opening rebuilds the editors from
        ' the registry.
        _Form_Opcje.Visible = False
    End Sub
End Class
