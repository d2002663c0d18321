' Periodically exports VAT register documents that have not been exported yet from CDN.VatNag into
' semicolon-separated text files, one for sales and one for purchases. Each run also writes a log
' file, can upload the export file over FTP, and records every exported document in the
' JK_OPT2STREAMsoft_Zalberix table so later runs skip it. The constructor registers the
' configurable parameters, opens the connection and makes sure the tracking table exists, and
' Form1_Load then restores the interval and automatic mode from the registry. Timer1 or Button1
' runs Timer1_Tick, which counts pending documents and calls Eksportuj_Dane for sales and then for
' purchases, while Timer2 counts __czas down for the status bar. The timers, the button, __czas
' and the status text are shared by these handlers and are put back after each run.
Imports JK_Bibliotekax_4
Imports JK_Bibliotekax_4.JK_Struktury.MyApp_Par_Dodatkowe_Class

Public Class Form1
    Inherits JK_Bibliotekax_4.Form_Pusta

    ''' <summary>
    ''' Seconds left until the next automatic export, shown in the status bar and the tray balloon.
    ''' Timer2 decrements it, and it is reset to NumericUpDown1.Value when the interval changes,
    ''' when automatic mode is switched, and after a run while automatic mode is on.
    ''' </summary>
    Public __czas As Long
    Public demo As Boolean = True
    ''' <summary>
    ''' Stays True until Form1_Load has applied the stored settings, so the ValueChanged and
    ''' CheckedChanged handlers ignore the changes Load makes itself instead of writing them
    ''' straight back to the registry.
    ''' </summary>
    Public _load As Boolean = True
    ''' <summary>
    ''' A raw SQL condition that both export queries put inside "AND (...)". The default registered
    ''' in the constructor is "1=1", which matches every row.
    ''' </summary>
    Public _Filtr_dokumentow As String


    ''' <summary>
    ''' Restores the export interval and automatic mode from the registry and starts the timers only
    ''' if automatic mode was saved as on.
    ''' </summary>
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        SS_Dolny.Visible = True
        SS_Gorny.Visible = True

        demo = Module_JK_Licencja.JK_Czy_Demo
        JK_Rejestry.Rejestr_Zapisz("Parametry2", JK_Kr(JK_Kr(Now.ToString & 12345, True, ""), True, ""), False)

        Me.Text = "Eksport Optima => STREAMsoft Zalberix [" & _Licencja_Wersja & " ver." & My.Application.Info.Version.ToString & "]"

        ' On first run the interval defaults to 3600 seconds. The value is stored in seconds and
        ' multiplied by 1000 because timer intervals are in milliseconds, so 3600 becomes 3600000.
        If Not JK_Rejestry.Rejestr_Czy_jest("Interwal", False) Then JK_Rejestry.Rejestr_Zapisz("Interwal", 3600, False)
        NumericUpDown1.Value = JK_Rejestry.Rejestr_Odczytaj("Interwal", False)
        Timer1.Interval = NumericUpDown1.Value * 1000
        __czas = NumericUpDown1.Value
        Timer1.Enabled = True

        ' Automatic mode is stored as 1 or 0, and only 1 turns the checkbox on. If the key is
        ' missing, the checkbox keeps its designer state.
        If JK_Rejestry.Rejestr_Czy_jest("Automat", False) Then CheckBox1.Checked = IIf(JK_Rejestry.Rejestr_Odczytaj("Automat", False) = 1, True, False)
        ' Cleared only after both controls hold their stored values, so that from here on user
        ' edits are saved by the change handlers.
        _load = False
        Timer1.Enabled = CheckBox1.Checked
        Timer2.Enabled = CheckBox1.Checked
        __czas = NumericUpDown1.Value

        TSL_Status.Visible = True
        TSL_Status.Text = "Status " & IIf(CheckBox1.Checked, " - Kojejny eksport za " & __czas & " sekund.", " - oczekiwanie na eksport wstrzymane")

        ' Read once at load, so a filter changed later takes effect only after the program
        ' restarts.
        _Filtr_dokumentow = JK_Rejestry.Rejestr_Odczytaj("Filtr dokumentów", False).ToString.Trim
    End Sub


    ''' <summary>
    ''' Registers the extra parameters with their defaults, sets library-wide error and cooperation
    ''' flags, and opens the connection. It ends the process when Tag is False after the connection
    ''' setup; otherwise it creates the tracking table before any query joins it.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        MyApp_Par_Dodatkowe.AddNew("Filtr dokumentów", "1=1")
        MyApp_Par_Dodatkowe.AddNew("Eksportuj dokumenty od dnia <rrrr-mm-dd>", "2023-01-01")
        MyApp_Par_Dodatkowe.AddNew("Folder plików eksportu", "c:\xxx")
        MyApp_Par_Dodatkowe.AddNew("Adres FTP", "ftp://ftp.example")
        MyApp_Par_Dodatkowe.AddNew("Użytkownik FTP", "xxx")
        MyApp_Par_Dodatkowe.AddNew("Hasło FTP", "xxx")
        ' Shown as a combo box limited to "Tak" and "Nie". Timer1_Tick compares it
        ' case-insensitively with "TAK" to pick active FTP mode.
        MyApp_Par_Dodatkowe.AddNew("FTP active <Tak/Nie>", "Tak", "", Par_Dodatkowy.MyApp_Par_Dodatkowe_Enum_Typ_Elementow.ComboBox, {"Tak", "Nie"})
        MyApp_Par_Dodatkowe.AddNew("Katalog FTP", "xxx")

        JK_Bibliotekax_4.Module_JK_Tabele._Wspolpraca_Z_Optima = True
        JK_Bibliotekax_4.JK_Module1._Bledy_Do_Logu = True
        JK_Bibliotekax_4.JK_Module1._Bledy_Do_Statusu = True
        JK_Bibliotekax_4.Module_JK_Tabele._Sprawdzac_Wersje = False
        JK_Bibliotekax_4.JK_Module1._Bledy_Do_Komunikatu = False
        Ustal_Connection(Me, True, "KB;KP", True)

        ' End stops the whole application at once, so no form is shown and the tracking table is
        ' not created.
        If Tag = False Then End

        ' Has to run before the first export, because both export queries LEFT JOIN this table.
        Tabela_CDN_JK_OPT2STREAMsoft_Zalberix()
    End Sub

    Public Function LogowanieAutomatyczne() As Boolean

    End Function

    ''' <summary>
    ''' Runs the same path as an automatic tick, including the folder check and the re-enabling of
    ''' the timers afterwards.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Timer1_Tick(sender, e)
    End Sub

    ''' <summary>
    ''' Applies a new interval at once, restarts the countdown and saves the value in seconds.
    ''' </summary>
    Private Sub NumericUpDown1_ValueChanged(sender As Object, e As EventArgs) Handles NumericUpDown1.ValueChanged
        If _load Then Exit Sub
        Timer1.Interval = NumericUpDown1.Value * 1000
        __czas = NumericUpDown1.Value
        JK_Rejestry.Rejestr_Zapisz("Interwal", NumericUpDown1.Value, False)
    End Sub

    ''' <summary>
    ''' Starts or stops both timers together, saves the mode as 1 or 0 and restarts the countdown
    ''' from the full interval.
    ''' </summary>
    Private Sub CheckBox1_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox1.CheckedChanged
        If _load Then Exit Sub
        Timer1.Enabled = CheckBox1.Checked
        Timer2.Enabled = CheckBox1.Checked
        JK_Rejestry.Rejestr_Zapisz("Automat", IIf(CheckBox1.Checked, 1, 0), False)
        __czas = NumericUpDown1.Value
        TSL_Status.Visible = True
        TSL_Status.Text = "Status " & IIf(CheckBox1.Checked, " - Kojejny eksport za " & __czas & " sekund.", " - oczekiwanie na eksport wstrzymane")
    End Sub

    ''' <summary>
    ''' Shows the current countdown and then decrements it, so the status text shows the value from
    ''' before this tick.
    ''' </summary>
    Private Sub Timer2_Tick(sender As Object, e As EventArgs) Handles Timer2.Tick
        TSL_Status.Visible = True
        TSL_Status.Text = "Status " & IIf(CheckBox1.Checked, " - Kojejny eksport za " & __czas & " sekund.", " - oczekiwanie na eksport wstrzymane")
        __czas -= 1
    End Sub

    ''' <summary>
    ''' Runs one export cycle: it checks the folder, blocks re-entry, counts pending documents
    ''' across both types, and exports sales (VaN_Typ 2) and then purchases (VaN_Typ 1) only when
    ''' that count is above zero.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        ' This check comes before the timers are disabled and before the Try, so when the folder
        ' is missing the timers and the button stay as they were and the next tick simply tries
        ' again.
        If Not IO.Directory.Exists(Module_JK_Funkcje.JK_LastChar(JK_Rejestry.Rejestr_Odczytaj("Folder plików eksportu", False), "\")) Then
            Module_Komunikat.JK_Komunikat(1, 20, "", "||Brak wymaganego folderu:||" & (Module_JK_Funkcje.JK_LastChar(JK_Rejestry.Rejestr_Odczytaj("Folder plików eksportu", False), "\")) & "||Przerywam eksport!", "", 1, "", 0, True, -1, DialogResult.OK, -1, "", 0, Nothing)
            Exit Sub
        End If

        Refresh()
        ' The timers and the button are stopped for the whole run because DoEvents inside the export
        ' loop handles pending messages, and a tick or a click must not start a second run in the
        ' middle of it.
        Timer1.Enabled = False
        Timer2.Enabled = False
        Button1.Enabled = False

        Dim _Kolumny As String = "count(CDN.VatNag.VaN_DataZap)"
        Dim _Tabele As String = "CDN.VatNag LEFT OUTER JOIN JK_OPT2STREAMsoft_Zalberix ON CDN.VatNag.VaN_VaNID = JK_OPT2STREAMsoft_Zalberix.JK_OPT2STREAMsoft_Zalberix_VaNID"
        ' A document is pending when it has no tracking row or its flag is 0. The start date is
        ' compared as text against a 'rrrr-mm-dd' value taken from the registry. Eksportuj_Dane
        ' repeats this condition and adds the type filter.
        Dim _Where As String = "(CDN.VatNag.VaN_DataZap >= '" & JK_Rejestry.Rejestr_Odczytaj("Eksportuj dokumenty od dnia <rrrr-mm-dd>", False) & "') AND (" & _Filtr_dokumentow & ") AND (JK_OPT2STREAMsoft_Zalberix.JK_OPT2STREAMsoft_Zalberix_Eksport IS NULL OR JK_OPT2STREAMsoft_Zalberix.JK_OPT2STREAMsoft_Zalberix_Eksport = 0)"

        Dim _DT As DataTable = Tabela_Select(_Kolumny, _Tabele, _Where, "", False, 0)

        Try
            ' The count covers both types, so a single pending purchase still starts the sales
            ' pass, which then finds no rows and logs "Brak danych do eksportu."
            If _DT.Rows.Count > 0 AndAlso CInt(_DT.Rows(0).Item(0)) > 0 Then
                Timer1.Enabled = False
                Timer2.Enabled = False
                Eksportuj_Dane(True)
                Eksportuj_Dane(False)
            End If
        Finally
            ' The timers and the button are restored, also when the export fails. The timers follow
            ' the checkbox, and the countdown restarts only when automatic mode is on.
            Timer1.Enabled = CheckBox1.Checked
            Timer2.Enabled = CheckBox1.Checked
            Button1.Enabled = True
            If CheckBox1.Checked Then __czas = NumericUpDown1.Value
            TSL_Status.Visible = True
            TSL_Status.Text = "Status " & IIf(CheckBox1.Checked, " - Kojejny eksport za " & __czas & " sekund.", " - oczekiwanie na eksport wstrzymane")
        End Try
    End Sub

    ''' <summary>
    ''' Writes one export file and one LOG_ file for either sales or purchases. Each pending
    ''' document becomes one line, and a tracking row is inserted after that line has been written.
    ''' The timers are left to follow the checkbox when the method ends.
    ''' </summary>
    Private Sub Eksportuj_Dane(_Czy_Sprzedaz As Boolean)
        ' The name holds the type and a timestamp down to the second, so the sales and purchase
        ' files from the same run never collide. The log file gets the same name with a "LOG_"
        ' prefix.
        Dim Filename_LOG As String = "Eksport_" & IIf(_Czy_Sprzedaz, "Sprzedaz", "Zakup") & "_" & Format(Now, "yyyyMMdd_HHmmss") & ".txt"
        Dim _folder As String = Module_JK_Funkcje.JK_LastChar(JK_Rejestry.Rejestr_Odczytaj("Folder plików eksportu", False), "\")
        Dim sw As IO.TextWriter = New IO.StreamWriter(_folder & "LOG_" & Filename_LOG)
        Refresh()

        NotifyIcon1.ShowBalloonTip(1500, Me.Text, "Rozpoczynam eksport danych...", ToolTipIcon.Info)
        sw.WriteLine(Format(Now, "yyyy-MM-dd HH:mm:ss") & " ; Rozpoczynam eksport danych...")

        TSL_Status.Text = "Eksportuję ..."
        TSL_Status.Visible = True

        Timer1.Enabled = False


        Dim _Kolumny As String = "*"
        Dim _Tabele As String = "CDN.VatNag INNER JOIN CDN.Kontrahenci ON VaN_PodID = Knt_KntId LEFT OUTER JOIN JK_OPT2STREAMsoft_Zalberix ON VaN_VaNID = JK_OPT2STREAMsoft_Zalberix_VaNID"
        ' Type 2 selects sales and type 1 selects purchases. The rest repeats the pending-document
        ' condition from Timer1_Tick.
        Dim _Where As String = "(VaN_Typ = " & IIf(_Czy_Sprzedaz, 2, 1) & ") and " & "(VaN_DataZap >= '" & JK_Rejestry.Rejestr_Odczytaj("Eksportuj dokumenty od dnia <rrrr-mm-dd>", False) & "') AND (" & _Filtr_dokumentow & ") AND (JK_OPT2STREAMsoft_Zalberix_Eksport IS NULL OR JK_OPT2STREAMsoft_Zalberix_Eksport = 0)"

        Dim _DT As DataTable = Tabela_Select(_Kolumny, _Tabele, _Where, "", False, 0)


        Refresh()

        If _DT.Rows.Count > 0 Then
            Dim Komunikat_Koncowy As String = "Eksport przebiegł pomyślnie."

            Dim writer As IO.TextWriter = Nothing
            Try
                ' The export file is written in Windows code page 1250 and replaces any file of
                ' the same name, because append is False.
                writer = New IO.StreamWriter(_folder & Filename_LOG, False, System.Text.Encoding.GetEncoding(1250))
                Dim netto23 As Double = 0.0
                Dim netto22 As Double = 0.0
                Dim netto8 As Double = 0.0
                Dim netto7 As Double = 0.0
                Dim nettozw As Double = 0.0
                Dim netto0 As Double = 0.0
                Dim nettonp As Double = 0.0
                Dim netto0np As Double = 0.0
                Dim netto6 As Double = 0.0
                Dim netto5 As Double = 0.0
                Dim netto4 As Double = 0.0
                Dim netto3 As Double = 0.0
                Dim nettonpU As Double = 0.0
                Dim netto0PN As Double = 0.0

                Dim vat23 As Double = 0.0
                Dim vat22 As Double = 0.0
                Dim vat8 As Double = 0.0
                Dim vat7 As Double = 0.0
                Dim vatzw As Double = 0.0
                Dim vat0 As Double = 0.0
                Dim vatnp As Double = 0.0
                Dim vat0np As Double = 0.0
                Dim vat6 As Double = 0.0
                Dim vat5 As Double = 0.0
                Dim vat4 As Double = 0.0
                Dim vat3 As Double = 0.0
                Dim vatnpU As Double = 0.0
                Dim vat0PN As Double = 0.0

                ' Fields are appended in a fixed order, each ending with ";". The receiving format
                ' depends on that order and on the count of separators, including the empty
                ' fields.
                For Each _Dokument As DataRow In _DT.Rows
                    TSL_Status.Text = "Eksportuję dokument " & _Dokument.Item("VaN_Dokument")
                    NotifyIcon1.ShowBalloonTip(1500, Me.Text, "Rozpoczynam eksport danych..." & vbCrLf & vbCrLf & "Eksportuję dokument " & _Dokument.Item("VaN_Dokument"), ToolTipIcon.Info)
                    sw.WriteLine(Format(Now, "yyyy-MM-dd HH:mm:ss") & " ; Eksportuję dokument " & _Dokument.Item("VaN_Dokument"))
                    My.Application.DoEvents()
                    Dim _linia As String = ""

                    ' VAN_NUMER 
                    _linia &= _Dokument.Item("VaN_Dokument") & ";"

                    ' VAN_DATADOKUMENT 
                    _linia &= Format(_Dokument.Item("VaN_DataWys"), "dd-MM-yyyy") & ";"

                    ' VAN_BRUTTO_PLN 
                    _linia &= IIf(_Dokument.Item("VaN_RozliczacVat7") = 0, _Dokument.Item("VaN_RazemBrutto").ToString.Replace(",", "."), _Dokument.Item("VaN_RazemNetto").ToString.Replace(",", ".")) & ";"

                    ' VAN_WALUTABRUTTO 
                    _linia &= "7;"

                    ' VAN_BRUTTOINNAWALUTA 
                    _linia &= ";"

                    ' VAN_BRUTTOINNAWALUTA_PLN 
                    _linia &= _Dokument.Item("VaN_KntNazwa1") & ";"

                    ' VAN_DANEKONTRAHENTA_ULICA 
                    _linia &= _Dokument.Item("VaN_KntUlica") & " " & _Dokument.Item("VaN_KntNrDomu") & IIf(_Dokument.Item("VaN_KntNrLokalu").ToString.Trim <> "", " / " & _Dokument.Item("VaN_KntNrLokalu"), "") & ";"

                    ' VAN_DANEKONTRAHENTA_KOD 
                    _linia &= _Dokument.Item("VaN_KntKodPocztowy") & ";"

                    ' VAN_DANEKONTRAHENTA_MIASTO 
                    _linia &= _Dokument.Item("VaN_KntMiasto") & ";"

                    ' VAN_DANEKONTRAHENTA_NRIDENTYFIK 
                    _linia &= _Dokument.Item("VaN_KntNipE") & ";"

                    ' VAN_RODZAJ - - Sprzedaż / Zakup  
                    _linia &= IIf(_Czy_Sprzedaz, "Sprzedaż", "Zakup") & ";"

                    ' VAN_RODZAJ_2S - - 'S' => sprzedaż / 'Z'=>zakup 
                    _linia &= IIf(_Czy_Sprzedaz, "S", "Z") & ";"


                    ' VAN_KOREKTA 
                    _linia &= IIf(_Dokument.Item("VaN_Korekta") = 0, "N", "T") & ";"

                    ' VAN_FISKALNA 
                    _linia &= IIf(_Dokument.Item("VaN_Fiskalna") = 1, "T", "N") & ";"

                    ' VAN_NBP 
                    _linia &= 1 & ";"

                    ' VAN_CZYROZLICZONY 
                    _linia &= IIf(_Dokument.Item("VaN_Export") = 0, "N", "T") & ";"


                    ' Należy rozdzielić kwoty zgodnie ze stawkami 

                    netto23 = 0.0
                    ' Every bucket is reset for each document so amounts do not carry over from
                    ' the previous invoice. Buckets that the loop below never adds to (22, 7, 0,
                    ' np, 0np, 6, 4, npU, 0%P) are always written as "0:0".
                    netto22 = 0.0
                    netto8 = 0.0
                    netto7 = 0.0
                    nettozw = 0.0
                    netto0 = 0.0
                    nettonp = 0.0
                    netto0np = 0.0
                    netto6 = 0.0
                    netto5 = 0.0
                    netto4 = 0.0
                    netto3 = 0.0
                    nettonpU = 0.0
                    netto0PN = 0.0

                    vat23 = 0.0
                    vat22 = 0.0
                    vat8 = 0.0
                    vat7 = 0.0
                    vatzw = 0.0
                    vat0 = 0.0
                    vatnp = 0.0
                    vat0np = 0.0
                    vat6 = 0.0
                    vat5 = 0.0
                    vat4 = 0.0
                    vat3 = 0.0
                    vatnpU = 0.0
                    vat0PN = 0.0

                    ' Fetches this document's per-rate VAT lines. A document with no lines in
                    ' cdn.VatTab is still exported, with every rate pair at zero.
                    Dim dane_VatTab As DataTable = Tabela_Select("*", "cdn.VatTab", "VaT_VaNID = " & _Dokument.Item("VaN_VaNID"), "", False, 0)
                    For Each r As DataRow In dane_VatTab.Rows
                        ' The rate is converted to Integer before matching, so only the
                        ' whole-number rates 23, 8, 5 and 3 get their own buckets.
                        Select Case CType(r.Item("VaT_Stawka"), Integer)
                            ' Converting to Integer rounds rather than truncates, so a stored rate
                            ' of 22.6 falls into the 23 case. Rates that fall into Case Else add
                            ' only their net amount to nettozw, and their VAT is not summed.
                            Case 23
                                netto23 += r.Item("VaT_Netto")
                                vat23 += r.Item("VaT_VAT")
                            Case 8
                                netto8 += r.Item("VaT_Netto")
                                vat8 += r.Item("VaT_VAT")
                            Case 5
                                netto5 += r.Item("VaT_Netto")
                                vat5 += r.Item("VaT_VAT")
                            Case 3
                                netto3 += r.Item("VaT_Netto")
                                vat3 += r.Item("VaT_VAT")
                            Case Else
                                nettozw += r.Item("VaT_Netto")
                        End Select
                    Next
                    ' Each rate is written as "label:net:vat;". Replace turns a decimal comma from
                    ' the current culture into a dot, so a net of 1234,5 with VAT 283,94 becomes
                    ' "23%:1234.5:283.94;".
                    _linia &= "23%:" & netto23.ToString.Replace(",", ".") & ":" & vat23.ToString.Replace(",", ".") & ";"
                    _linia &= "22%:" & netto22.ToString.Replace(",", ".") & ":" & vat22.ToString.Replace(",", ".") & ";"
                    _linia &= "8%:" & netto8.ToString.Replace(",", ".") & ":" & vat8.ToString.Replace(",", ".") & ";"
                    _linia &= "7%:" & netto7.ToString.Replace(",", ".") & ":" & vat7.ToString.Replace(",", ".") & ";"
                    _linia &= "zw:" & nettozw.ToString.Replace(",", ".") & ":" & vatzw.ToString.Replace(",", ".") & ";"
                    _linia &= "0%:" & netto0.ToString.Replace(",", ".") & ":" & vat0.ToString.Replace(",", ".") & ";"
                    _linia &= "np:" & nettonp.ToString.Replace(",", ".") & ":" & vatnp.ToString.Replace(",", ".") & ";"
                    _linia &= "0np:" & netto0np.ToString.Replace(",", ".") & ":" & vat0np.ToString.Replace(",", ".") & ";"
                    _linia &= "6%:" & netto6.ToString.Replace(",", ".") & ":" & vat6.ToString.Replace(",", ".") & ";"
                    _linia &= "5%:" & netto5.ToString.Replace(",", ".") & ":" & vat5.ToString.Replace(",", ".") & ";"
                    _linia &= "4%:" & netto4.ToString.Replace(",", ".") & ":" & vat4.ToString.Replace(",", ".") & ";"
                    _linia &= "3%:" & netto3.ToString.Replace(",", ".") & ":" & vat3.ToString.Replace(",", ".") & ";"
                    _linia &= "npU:" & nettonpU.ToString.Replace(",", ".") & ":" & vatnpU.ToString.Replace(",", ".") & ";"
                    _linia &= "0%P:" & netto0PN.ToString.Replace(",", ".") & ":" & vat0PN.ToString.Replace(",", ".") & ";"


                    _linia &= ";;;;;;;;"

                    'VAN_KONTRAHENT_NAZWAPELNA 
                    _linia &= (_Dokument.Item("VaN_KntNazwa1").ToString.Trim & " " & _Dokument.Item("VaN_KntNazwa2").ToString.Trim & " " & _Dokument.Item("VaN_KntNazwa3").ToString.Trim).Trim & ";"

                    ' VAN_PODATEK_SZT_PLN 
                    _linia &= "0.00;"

                    ' VAN_PODATEK_KRAJOWE_PLN 
                    _linia &= "0.00;"

                    ' VAN_PODATEK_23_PLN 
                    _linia &= "0.00;"

                    ' VAN_KONTRAHENT_ID 
                    _linia &= _Dokument.Item("Knt_KntID") & ";"

                    ' VAN_EKSPORTOWA 
                    _linia &= IIf(_Dokument.Item("VaN_Export") = 3 Or (_Dokument.Item("VaN_Export") = 4), "T", "N") & ";"

                    ' VAN_KONTRAHENT_ZAGRANICZNY_KRAJ 
                    _linia &= _Dokument.Item("VaN_KntKraj") & ";"

                    ' VAN_KONTRAHENT_ZAGRANICZNY_NIP 
                    _linia &= "0.00;"

                    ' VAN_KONTRAHENT_ZAGRANICZNY_EKSPORTOWANY 
                    _linia &= "0.00;"

                    ' VAN_KONTRAHENT_ZAGRANICZNY 
                    _linia &= "0.00;"

                    ' VAN_DATASPRZEDAZY 
                    _linia &= Format(_Dokument.Item("VaN_DataOpe"), "dd-MM-yyyy") & ";"

                    ' VAN_DATAWYSTAWIENIA 
                    _linia &= Format(_Dokument.Item("VaN_DataWys"), "dd-MM-yyyy") & ";"

                    ' VAN_Czy_Wliczyc_do_Limitu_MP 
                    _linia &= IIf(_Dokument.Item("VaN_MalyPod") = 1, "T", "N") & ";"

                    ' Net total of only the 23, 8, 5 and 3 percent buckets. Amounts collected in
                    ' nettozw are left out, so for net 100 at 23% plus 50 at 0%, this field is
                    ' 100.
                    _linia &= (netto23 + netto8 + netto5 + netto3).ToString.Replace(",", ".") & ";"

                    ' VAN_PRECYZJA_ROZNICA 
                    _linia &= "0.0000;"

                    ' VAN_WALUTAPRECYZJA_PROC 
                    _linia &= "0.0000;"

                    ' VAN_CZY_FLESZ 
                    _linia &= "N;"

                    ' Flushing after every line means each document's line is on disk before its
                    ' tracking row is inserted below.
                    writer.WriteLine(_linia)
                    writer.Flush()

                    ' Inserts a row with the flag set to 1, which makes both pending queries
                    ' exclude this document on later runs.
                    Tabela_WykonajPolecenie("INSERT INTO JK_OPT2STREAMsoft_Zalberix (JK_OPT2STREAMsoft_Zalberix_VaNID, JK_OPT2STREAMsoft_Zalberix_Eksport, JK_OPT2STREAMsoft_Zalberix_Data) VALUES (" & _Dokument.Item("VaN_VaNID") & ",1,getdate())", False, 0)

                Next
                ' The file is closed before the upload because ReadAllBytes below reads it back
                ' from disk.
                writer.Flush()
                writer.Close()
                writer = Nothing

                ' The upload, and the success balloon and log line, happen only when the license
                ' number is positive. Otherwise the run ends with the file written locally and no
                ' completion entry in the log.
                If Module_JK_Licencja._Licencja_WersjaNr > 0 Then
                    Try
                        Dim _adres_FTP As String = CType(JK_Rejestry.Rejestr_Odczytaj("Adres FTP", False), String) & IIf(JK_Rejestry.Rejestr_Odczytaj("Adres FTP", False).ToString.EndsWith("/"), "", "/") & JK_Rejestry.Rejestr_Odczytaj("Katalog FTP", False).ToString & IIf(JK_Rejestry.Rejestr_Odczytaj("Katalog FTP", False).ToString.EndsWith("/"), "", "/") & Filename_LOG

                        Dim File_To_Send As String = _folder & Filename_LOG

                        Dim request As System.Net.FtpWebRequest = DirectCast(System.Net.WebRequest.Create(_adres_FTP), System.Net.FtpWebRequest)
                        request.Credentials = New Net.NetworkCredential(JK_Rejestry.Rejestr_Odczytaj("Użytkownik FTP", False).ToString, JK_Rejestry.Rejestr_Odczytaj("Hasło FTP", False).ToString)
                        request.Method = "STOR"
                        ' Ten-second timeout in milliseconds. The proxy is set to Nothing so the
                        ' request goes straight to the server.
                        request.Timeout = 10000
                        request.Proxy = Nothing
                        ' "Tak" in any letter case selects active mode (UsePassive False). Any
                        ' other value uses passive mode.
                        request.UsePassive = IIf(JK_Rejestry.Rejestr_Odczytaj("FTP active <Tak/Nie>", False).ToString.ToUpper = "TAK", False, True)

                        ' The whole file is loaded into memory and sent in one write with the STOR
                        ' command.
                        Dim fileContents As Byte() = IO.File.ReadAllBytes(File_To_Send)
                        Dim requestStream As IO.Stream = request.GetRequestStream()
                        requestStream.Write(fileContents, 0, fileContents.Length)
                        requestStream.Close()
                        requestStream.Dispose()

                        NotifyIcon1.ShowBalloonTip(1500, Me.Text, "Zakończono eksport danych." & vbCrLf & vbCrLf & Komunikat_Koncowy, ToolTipIcon.Info)
                        sw.WriteLine(Format(Now, "yyyy-MM-dd HH:mm:ss") & " ; Zakończono eksport danych." & Komunikat_Koncowy)
                    Catch ex As Exception
                        ' An FTP failure only changes the final message and the log entry.
                        ' Documents already written keep their tracking rows, so they are not
                        ' exported again.
                        Komunikat_Koncowy = "Eksport z błędami!" & vbCrLf & ex.Message
                        NotifyIcon1.ShowBalloonTip(150000, Me.Text, "Zakończono eksport danych." & vbCrLf & vbCrLf & Komunikat_Koncowy, ToolTipIcon.Info)
                        sw.WriteLine(Format(Now, "yyyy-MM-dd HH:mm:ss") & " ; Zakończono eksport danych." & Komunikat_Koncowy)
                    End Try
                End If

            Catch ex As IO.IOException
                ' Only IO exceptions are caught here, and the writer is closed if it is still
                ' open. Any other exception type leaves the method and reaches the Finally in
                ' Timer1_Tick.
                If writer IsNot Nothing Then writer.Close()
                Komunikat_Koncowy = "Eksport z błędami!" & vbCrLf & ex.Message
                NotifyIcon1.ShowBalloonTip(150000, Me.Text, "Zakończono eksport danych." & vbCrLf & vbCrLf & Komunikat_Koncowy, ToolTipIcon.Info)
                sw.WriteLine(Format(Now, "yyyy-MM-dd HH:mm:ss") & " ; Zakończono eksport danych." & Komunikat_Koncowy)
            End Try

        Else
            NotifyIcon1.ShowBalloonTip(1500, Me.Text, "Brak danych do eksportu.", ToolTipIcon.Info)
            sw.WriteLine(Format(Now, "yyyy-MM-dd HH:mm:ss") & " ; Brak danych do eksportu.")
        End If
        sw.Flush()
        sw.Close()
        sw = Nothing

        ' Re-enables only Timer1. Timer2 and Button1 are restored by the Finally in Timer1_Tick.
        Timer1.Enabled = CheckBox1.Checked
        If CheckBox1.Checked Then __czas = NumericUpDown1.Value
        TSL_Status.Visible = True
        TSL_Status.Text = "Status " & IIf(CheckBox1.Checked, " - Kojejny eksport za " & __czas & " sekund.", " - oczekiwanie na eksport wstrzymane")
    End Sub

    ''' <summary>
    ''' Creates the tracking table only when no user table with that name exists, so it is run on
    ''' every start. Each row links a CDN.VatNag ID to a bit flag and a timestamp, with an identity
    ''' column as the clustered primary key.
    ''' </summary>
    Public Sub Tabela_CDN_JK_OPT2STREAMsoft_Zalberix()
        Dim _SQL_Statement As String = ""

        _SQL_Statement &= "SET ANSI_NULLS ON" & vbCrLf
        _SQL_Statement &= "SET QUOTED_IDENTIFIER ON" & vbCrLf
        _SQL_Statement &= "IF not EXISTS (SELECT * FROM sys.objects WHERE object_id = OBJECT_ID(N'[dbo].[JK_OPT2STREAMsoft_Zalberix]') AND type in (N'U'))" & vbCrLf
        _SQL_Statement &= "CREATE TABLE [dbo].[JK_OPT2STREAMsoft_Zalberix](" & vbCrLf
        _SQL_Statement &= "[JK_OPT2STREAMsoft_Zalberix_ID] [int] IDENTITY(1,1) NOT NULL," & vbCrLf
        _SQL_Statement &= "[JK_OPT2STREAMsoft_Zalberix_VaNID] [int] NOT NULL," & vbCrLf
        _SQL_Statement &= "[JK_OPT2STREAMsoft_Zalberix_Eksport] [bit] NOT NULL," & vbCrLf
        _SQL_Statement &= "[JK_OPT2STREAMsoft_Zalberix_Data] [datetime] NULL," & vbCrLf
        _SQL_Statement &= "CONSTRAINT [PK_JK_OPT2STREAMsoft_Zalberix] PRIMARY KEY CLUSTERED " & vbCrLf
        _SQL_Statement &= "(" & vbCrLf
        _SQL_Statement &= "[JK_OPT2STREAMsoft_Zalberix_ID] Asc" & vbCrLf
        _SQL_Statement &= ")WITH (PAD_INDEX  = OFF, STATISTICS_NORECOMPUTE  = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS  = ON, ALLOW_PAGE_LOCKS  = ON) ON [PRIMARY]" & vbCrLf
        _SQL_Statement &= ") ON [PRIMARY]" & vbCrLf

        Tabela_WykonajPolecenie(_SQL_Statement, False, 0)
    End Sub

    ''' <summary>
    ''' Every click and double-click handler on the tray icon shows the window and restores it from
    ''' minimized. Click and MouseClick can both fire for one click, which just repeats the same two
    ''' steps.
    ''' </summary>
    Private Sub NotifyIcon1_Click(sender As Object, e As EventArgs) Handles NotifyIcon1.Click
        Me.Show()
        Me.WindowState = FormWindowState.Normal
    End Sub

    Private Sub NotifyIcon1_DoubleClick(sender As Object, e As EventArgs) Handles NotifyIcon1.DoubleClick
        Me.Show()
        Me.WindowState = FormWindowState.Normal
    End Sub

    Private Sub NotifyIcon1_MouseClick(sender As Object, e As MouseEventArgs) Handles NotifyIcon1.MouseClick
        Me.Show()
        Me.WindowState = FormWindowState.Normal
    End Sub

    Private Sub NotifyIcon1_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles NotifyIcon1.MouseDoubleClick
        Me.Show()
        Me.WindowState = FormWindowState.Normal
    End Sub

    ''' <summary>
    ''' Hovering over the tray icon shows the current countdown, or a paused message when automatic
    ''' mode is off.
    ''' </summary>
    Private Sub NotifyIcon1_MouseMove(sender As Object, e As MouseEventArgs) Handles NotifyIcon1.MouseMove
        NotifyIcon1.ShowBalloonTip(1000, Me.Text, IIf(CheckBox1.Checked, "Kojejny eksport za " & __czas & " sekund.", "Automatyczny eksport wstrzymany."), ToolTipIcon.Info)
    End Sub


    ''' <summary>
    ''' Minimizing removes the taskbar button, so the tray icon handlers above are the way back to
    ''' the window. Any other state brings the button back.
    ''' </summary>
    Private Sub Form1_SizeChanged(sender As Object, e As EventArgs) Handles Me.SizeChanged
        If Me.WindowState = FormWindowState.Minimized Then
            Me.ShowInTaskbar = False
            ' Autohide
        Else
            Me.ShowInTaskbar = True
        End If
    End Sub

End Class
