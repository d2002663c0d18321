Imports System.Net.Sockets
Imports JK_Bibliotekax_4
Imports JK_OPT2STREAMsoft_Zalberix
Imports Microsoft.Win32
Imports Mono.Data.Sqlite

''' <summary>The SQL Server stand-in on a free port, its data in a temporary folder.</summary>
Public Class Serwer
    Implements IDisposable
    ''' <summary>
    ''' Fields initialise in declaration order, so Folder and Port are set before Proces uses them.
    ''' </summary>
    Public ReadOnly Folder As String = Katalog()
    Public ReadOnly Port As Integer = WolnyPort()
    ''' <summary>
    ''' The two arguments are the port, then the folder, in the order SqlServer.Main reads them.
    ''' </summary>
    Private ReadOnly Proces As Process = Uruchom("mono", Path.Combine(Path.GetDirectoryName(GetType(Serwer).Assembly.Location), "SqlServer.exe") & " " & Port & " " & Folder, Port)

    Public Shared Function Katalog() As String
        ' The "N" format gives 32 hex digits with no hyphens, so each call gets a new, empty
        ' folder.
        Katalog = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(Katalog)
    End Function

    Public Shared Function WolnyPort() As Integer
        ' Port 0 makes the system choose a free port. The listener is stopped at once so the
        ' server can bind that port.
        Dim l As New TcpListener(Net.IPAddress.Loopback, 0)
        l.Start()
        WolnyPort = CType(l.LocalEndpoint, Net.IPEndPoint).Port
        l.Stop()
    End Function

    ''' <summary>Starts a server and waits until it takes connections on its port.</summary>
    Public Shared Function Uruchom(program As String, argumenty As String, port As Integer) As Process
        Uruchom = Process.Start(New ProcessStartInfo(program, argumenty) With {.UseShellExecute = False})
        ' Polls up to 100 times, 100 ms apart, which is about ten seconds. The process is returned
        ' whether or not the port ever answered.
        For i As Integer = 1 To 100
            Try
                ' Opening and closing a connection at once only shows that the listener accepts.
                Using New TcpClient("127.0.0.1", port)
                End Using
                Exit For
            Catch ex As SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Proces.Kill()
    End Sub
End Class

Public Class Testy
    Implements IClassFixture(Of Serwer), IDisposable
    Private ReadOnly Baza As Serwer
    Private f As Form1
    ''' <summary>
    ''' Each test gets its own export folder, so file counts from other tests do not mix in.
    ''' </summary>
    Private ReadOnly Eksport As String = Serwer.Katalog()

    Public Sub New(s As Serwer)
        Baza = s
        ' With False, deleting a key that is absent does not throw. Every setting left by an
        ' earlier test goes, so registration defaults apply again.
        Registry.CurrentUser.DeleteSubKeyTree("Software\" & Application.ProductName, False)
        ' Points the form's connection at the fixture's server and its Optima database.
        Rejestr_Zapisz("Polaczenie", "Server=127.0.0.1," & s.Port & ";Database=Optima;User Id=sa;Password=x", False)
        Rejestr_Zapisz("Folder plików eksportu", Eksport, False)
        ' Each test starts with no documents, nothing marked as exported and only contractor 7,
        ' the one Dokument refers to.
        Sql("DROP TABLE IF EXISTS JK_OPT2STREAMsoft_Zalberix; DELETE FROM CDN.VatNag; DELETE FROM CDN.VatTab; DELETE FROM CDN.Kontrahenci; INSERT INTO CDN.Kontrahenci (Knt_KntId) VALUES (@p0)", 7)
    End Sub

    ''' <summary>Mono's NotifyIcon is not disposed with the form's components, so it is disposed here.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' The null-conditional covers tests that never call Nowy.
        f?.NotifyIcon1.Dispose()
        f?.Dispose()
    End Sub

    Private Function Sql(polecenie As String, ParamArray wartosci As Object()) As Object
        ' Reaches the SQLite files directly, not through the server. CDN is attached under the
        ' same name the server uses, so CDN.table names resolve.
        Using c As New SqliteConnection("Data Source=" & Path.Combine(Baza.Folder, "Optima.db")), k As New SqliteCommand("ATTACH DATABASE @cdn AS CDN; " & polecenie, c)
            c.Open()
            k.Parameters.AddWithValue("@cdn", Path.Combine(Baza.Folder, "CDN.db"))
            For i As Integer = 0 To wartosci.Length - 1
                ' Values bind in order as @p0, @p1 and so on.
                k.Parameters.AddWithValue("@p" & i, wartosci(i))
            Next
            ' Returns the first column of the first row. SQLite's count(*) arrives as a Long,
            ' hence the 1L in the asserts.
            Return k.ExecuteScalar()
        End Using
    End Function

    ''' <summary>A document of contractor 7 with its VAT rows, given as rate, net, VAT.</summary>
    Private Sub Dokument(id As Integer, typ As Integer, numer As String, data As Date, ParamArray vat As Double())
        Dim netto As Double = 0, brutto As Double = 0
        ' vat is read in threes. For rates 23, 100, 23; 8, 50.5, 4.04; 0, 20, 0 the net total is
        ' 170.5 and the gross total is 197.54, the amount expected in the sales line.
        For i As Integer = 0 To vat.Length - 1 Step 3
            Sql("INSERT INTO CDN.VatTab (VaT_VaNID, VaT_Stawka, VaT_Netto, VaT_VAT) VALUES (@p0, @p1, @p2, @p3)", id, vat(i), vat(i + 1), vat(i + 2))
            netto += vat(i + 1) : brutto += vat(i + 1) + vat(i + 2)
        Next
        ' @p3 fills both VaN_DataZap and VaN_DataWys. VaN_DataOpe is one day earlier, which is why
        ' 04-03-2024 appears in the expected line.
        Sql("INSERT INTO CDN.VatNag (VaN_VaNID, VaN_Typ, VaN_Dokument, VaN_DataZap, VaN_DataWys, VaN_DataOpe, VaN_PodID, VaN_RazemBrutto, VaN_RazemNetto, VaN_KntNazwa1, VaN_KntNazwa2, VaN_KntUlica, VaN_KntNrDomu, VaN_KntNrLokalu, VaN_KntMiasto, VaN_KntKodPocztowy, VaN_KntNipE) VALUES (@p0, @p1, @p2, @p3, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10, @p11, @p12, @p13, @p14, @p15)",
            id, typ, numer, data, data.AddDays(-1), 7, brutto, netto, "Zakład Łódź", "Sp. z o.o.", "Piękna", "5", "2", "Łódź", "90-001", "PL123")
    End Sub

    Private Function Wyeksportowane() As Long
        ' The count of rows in JK_OPT2STREAMsoft_Zalberix, which the tests treat as the documents
        ' marked as exported.
        Return Sql("SELECT count(*) FROM JK_OPT2STREAMsoft_Zalberix")
    End Function

    Private Sub Nowy()
        f = New Form1
        f.Show()
        ' Handles messages queued by showing the form before the test goes on.
        Application.DoEvents()
    End Sub

    Private Shared Function Czekaj(warunek As Func(Of Boolean), sekundy As Integer) As Boolean
        Dim koniec As Date = Now.AddSeconds(sekundy)
        ' Pumps messages between checks so the form's timers can fire on this thread.
        ' Czekaj(Function() False, n) is an n-second pause that keeps the form live.
        Do Until warunek() OrElse Now > koniec
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
        ' Checks once more, so a condition met right at the deadline still passes.
        Return warunek()
    End Function

    Private Shared Function Dane(folder As String) As String()
        ' The pattern matches names beginning with Eksport_, so LOG_Eksport_ files are not
        ' counted.
        Return Directory.GetFiles(folder, "Eksport_*")
    End Function

    <Fact>
    Public Sub Start_tworzy_tabele_i_odtwarza_interwal_oraz_automat_z_odliczaniem()
        Rejestr_Zapisz("Interwal", 5, False)
        Rejestr_Zapisz("Automat", 1, False)
        Nowy()
        Assert.Equal(1L, Sql("SELECT count(*) FROM sqlite_master WHERE name = @p0", "JK_OPT2STREAMsoft_Zalberix"))
        Assert.StartsWith("Eksport Optima => STREAMsoft Zalberix [DEMO ver.", f.Text)
        Assert.Equal(5D, f.NumericUpDown1.Value)
        ' The interval of 5 read from the registry becomes 5000 ms.
        Assert.Equal(5000, f.Timer1.Interval)
        Assert.True(f.CheckBox1.Checked And f.Timer1.Enabled And f.Timer2.Enabled)
        Assert.True(Czekaj(Function() f.TSL_Status.Text = "Status  - Kojejny eksport za 3 sekund.", 8))
    End Sub

    <Fact>
    Public Sub Eksport_reczny_pisze_pliki_w_1250_i_oznacza_dokumenty()
        ' Type 2 documents go to the sales file and type 1 to the purchase file.
        Dokument(1, 2, "FS/1", #3/5/2024#, 23, 100, 23, 8, 50.5, 4.04, 0, 20, 0)
        Dokument(2, 2, "FS/2", #3/6/2024#, 23, 10, 2.3)
        Dokument(3, 1, "FZ/1", #3/7/2024#, 8, 40, 3.2)
        Nowy()
        ' A click that comes a second into the export loop, while it handles messages, must not start
        ' a second run.
        f.BeginInvoke(New Action(Sub()
                                     Threading.Thread.Sleep(1000)
                                     f.Button1.PerformClick()
                                 End Sub))
        f.Button1.PerformClick()
        Dim cp1250 As Text.Encoding = Text.Encoding.GetEncoding(1250)
        Dim sprzedaz As String() = File.ReadAllLines(Directory.GetFiles(Eksport, "Eksport_Sprzedaz_*").Single, cp1250)
        ' One line for each of the two sales documents.
        Assert.Equal(2, sprzedaz.Length)
        Assert.Equal("FS/1;05-03-2024;197.54;7;;Zakład Łódź;Piękna 5 / 2;90-001;Łódź;PL123;Sprzedaż;S;N;N;1;N;23%:100:23;22%:0:0;8%:50.5:4.04;7%:0:0;zw:20:0;0%:0:0;np:0:0;0np:0:0;6%:0:0;5%:0:0;4%:0:0;3%:0:0;npU:0:0;0%P:0:0;;;;;;;;;Zakład Łódź Sp. z o.o.;0.00;0.00;0.00;7;N;PL;0.00;0.00;0.00;04-03-2024;05-03-2024;N;150.5;0.0000;0.0000;N;", sprzedaz(0))
        Assert.StartsWith("FZ/1;07-03-2024;43.2;7;;", File.ReadAllLines(Directory.GetFiles(Eksport, "Eksport_Zakup_*").Single, cp1250).Single)
        ' One log file each for sales and for purchases.
        Assert.Equal(2, Directory.GetFiles(Eksport, "LOG_Eksport_*").Length)
        Assert.Equal(3L, Wyeksportowane())
        f.Button1.PerformClick()
        ' A second click with nothing new writes no further data files.
        Assert.Equal(2, Dane(Eksport).Length)
    End Sub

    <Fact>
    Public Sub Data_poczatkowa_i_filtr_pomijaja_dokumenty()
        Rejestr_Zapisz("Eksportuj dokumenty od dnia <rrrr-mm-dd>", "2024-01-01", False)
        Rejestr_Zapisz("Filtr dokumentów", "VaN_Dokument NOT LIKE 'PA%'", False)
        Dokument(1, 2, "FS/1", #3/5/2024#, 23, 100, 23)
        ' Dated before the start date.
        Dokument(2, 2, "FS/2", #12/31/2023#, 23, 100, 23)
        ' Excluded by the filter.
        Dokument(3, 2, "PA/1", #3/5/2024#, 23, 100, 23)
        Nowy()
        f.Button1.PerformClick()
        Assert.StartsWith("FS/1;", File.ReadAllLines(Dane(Eksport).Single).Single)
        Assert.Equal(1L, Sql("SELECT JK_OPT2STREAMsoft_Zalberix_VaNID FROM JK_OPT2STREAMsoft_Zalberix"))
    End Sub

    <Fact>
    Public Sub Brak_folderu_pokazuje_komunikat_ktory_sam_sie_zamyka()
        Dokument(1, 2, "FS/1", #3/5/2024#, 23, 100, 23)
        ' A subfolder that does not exist.
        Rejestr_Zapisz("Folder plików eksportu", Path.Combine(Eksport, "brak"), False)
        Nowy()
        ' The message is modal and PerformClick blocks until it closes. The timer still ticks
        ' inside the modal loop and looks for a label with the text.
        Using t As New Timer With {.Interval = 1000}
            f.CheckBox1.Checked = True
            Dim widziany As Boolean
            AddHandler t.Tick, Sub() widziany = widziany Or Application.OpenForms.OfType(Of Form).Any(Function(o) o.Controls.OfType(Of Label).Any(Function(l) l.Text.Contains("Brak wymaganego folderu:")))
            t.Start()
            Dim czas As Stopwatch = Stopwatch.StartNew()
            f.Button1.PerformClick()
            Assert.True(widziany)
            ' The time taken shows the click returned only after the message closed itself.
            Assert.InRange(czas.Elapsed.TotalSeconds, 19, 40)
            Assert.Equal(0L, Wyeksportowane())
            ' The failed run leaves the automatic timers running.
            Assert.True(f.Timer1.Enabled And f.Timer2.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub Automat_eksportuje_bez_klikniecia_i_zapisuje_ustawienia()
        Dokument(1, 2, "FS/1", #3/5/2024#, 23, 100, 23)
        Nowy()
        f.NumericUpDown1.Value = 1
        f.CheckBox1.Checked = True
        ' With an interval of 1 second, the timer exports without a click within ten seconds.
        Assert.True(Czekaj(Function() Wyeksportowane() = 1, 10))
        Assert.Equal("1", Rejestr_Odczytaj("Interwal", False))
        Assert.Equal("1", Rejestr_Odczytaj("Automat", False))
        ' A log file that can't be made stops the run with an error, and the next runs stay due.
        ' The names start a second after the automatic run's own log.
        Czekaj(Function() False, 1)
        For i As Integer = 0 To 5
            ' Folders named as the log files the next six seconds would produce, so creating the
            ' log file fails.
            Directory.CreateDirectory(Path.Combine(Eksport, "LOG_Eksport_Sprzedaz_" & Format(Now.AddSeconds(i), "yyyyMMdd_HHmmss") & ".txt"))
        Next
        Dokument(2, 2, "FS/2", #3/5/2024#, 23, 100, 23)
        ' The exception comes out of the click.
        Assert.Throws(Of UnauthorizedAccessException)(Sub() f.Button1.PerformClick())
        Assert.True(f.Timer1.Enabled And f.Timer2.Enabled And f.Button1.Enabled)
    End Sub

    <Fact>
    Public Sub Opcje_zapisuja_folder_uzyty_w_kolejnym_eksporcie()
        Dim inny As String = Serwer.Katalog()
        Dokument(1, 2, "FS/1", #3/5/2024#, 23, 100, 23)
        Nowy()
        ' The first item of SS_Gorny opens the options panel.
        f.SS_Gorny.Items(0).PerformClick()
        Assert.True(f._Form_Opcje.Visible)
        Dim edytor As Control = f._Form_Opcje.Controls("Folder plików eksportu")
        Assert.Equal(Eksport, edytor.Text)
        ' This value is the default written at registration, since the constructor cleared the
        ' key.
        Assert.Equal("Tak", f._Form_Opcje.Controls("FTP active <Tak/Nie>").Text)
        edytor.Text = inny
        f.B_Zapisz.PerformClick()
        Assert.False(f._Form_Opcje.Visible)
        Assert.Equal(inny, Rejestr_Odczytaj("Folder plików eksportu", False))
        f.Button1.PerformClick()
        ' The next export uses the saved folder, not the one read at start.
        Assert.Single(Dane(inny))
        Assert.Empty(Dane(Eksport))
    End Sub

    <Fact>
    Public Sub FTP_tylko_za_sprawdzeniem_licencji()
        Dim serwerFtp As String = Serwer.Katalog(), port As Integer = Serwer.WolnyPort()
        Directory.CreateDirectory(Path.Combine(serwerFtp, "in"))
        Rejestr_Zapisz("Adres FTP", "ftp://127.0.0.1:" & port, False)
        Rejestr_Zapisz("Katalog FTP", "in", False)
        Rejestr_Zapisz("Użytkownik FTP", "jan", False)
        Rejestr_Zapisz("Hasło FTP", "tajne", False)
        Nowy()
        ' pyftpdlib with write access (-w), rooted in serwerFtp, with the same user and password
        ' as the registry. Uruchom waits for its port.
        Using ftp As Process = Serwer.Uruchom("/usr/bin/python3", "-m pyftpdlib -i 127.0.0.1 -p " & port & " -w -d " & serwerFtp & " -u jan -P tajne", port)
            Try
                Dokument(1, 2, "FS/1", #3/5/2024#, 23, 100, 23)
                f.Button1.PerformClick()
                Assert.Equal(1L, Wyeksportowane())
                ' With _Licencja_WersjaNr at 0, the document is exported and marked, but nothing
                ' is uploaded.
                Assert.Empty(Directory.GetFiles(Path.Combine(serwerFtp, "in")))
                Module_JK_Licencja._Licencja_WersjaNr = 1
                Dokument(2, 1, "FZ/1", #3/5/2024#, 23, 100, 23)
                f.Button1.PerformClick()
                Dim wyslany As String = Directory.GetFiles(Path.Combine(serwerFtp, "in")).Single
                ' The uploaded file is byte for byte the purchase file written locally.
                Assert.Equal(File.ReadAllBytes(Directory.GetFiles(Eksport, "Eksport_Zakup_*").Single), File.ReadAllBytes(wyslany))
            Finally
                ' Kills the FTP server even when an assert fails.
                ftp.Kill()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub Minimalizacja_chowa_z_paska_a_ikona_przywraca()
        Nowy()
        ' The window manager frames the new window first: a minimize sent before that is lost.
        Czekaj(Function() False, 1)
        f.WindowState = FormWindowState.Minimized
        Assert.True(Czekaj(Function() Not f.ShowInTaskbar, 5))
        ' Mono makes the window anew when ShowInTaskbar changes and then reports it as Normal, so
        ' the test can only see that the tray click shows the form in its normal state.
        GetType(NotifyIcon).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f.NotifyIcon1, {EventArgs.Empty})
        Assert.True(f.Visible)
        Assert.Equal(FormWindowState.Normal, f.WindowState)
    End Sub

    <Fact>
    Public Sub Blad_zapytania_trafia_do_statusu_i_logu_a_wynik_jest_pusty()
        Nowy()
        ' Tabela_Select catches the failure, reports it through Zglos_Blad and returns an empty
        ' table.
        Assert.Empty(Tabela_Select("*", "Nie_ma_tabeli", "1=1", "", False, 0).Rows)
        ' The status bar shows the message only when the form shown by Nowy is the one held in
        ' Module_JK_Tabele._Form.
        Assert.Contains("Nie_ma_tabeli", f.TSL_Status.Text)
        ' The log is appended to, one timestamped line per failure.
        Assert.Contains("Nie_ma_tabeli", File.ReadAllText(Plik_Logu))
    End Sub
End Class
