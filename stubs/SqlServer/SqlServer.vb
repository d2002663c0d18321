' Stand-in for the Optima company database on Microsoft SQL Server, which cannot run here.
' It listens on 127.0.0.1 at the port given first on its command line, speaks the part of TDS 7.4
' that System.Data.SqlClient uses (PRELOGIN without encryption, LOGIN7, SQL batches), turns the
' T-SQL it gets into SQLite's dialect and runs it on the SQLite files in the folder given second:
' Optima.db, with CDN.db attached as the schema CDN, made from cdn.sql when it is new.
Imports System.Net
Imports System.Net.Sockets
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Module SqlServer
    Private Folder As String

    Sub Main(args As String())
        Folder = args(1)
        If Not File.Exists(Path.Combine(Folder, "CDN.db")) Then
            Using c As SqliteConnection = Polacz(), k As New SqliteCommand(File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "cdn.sql")), c)
                k.ExecuteNonQuery()
            End Using
        End If
        Dim l As New TcpListener(IPAddress.Loopback, CInt(args(0)))
        l.Start()
        Console.WriteLine("Listening on 127.0.0.1:" & args(0))
        Do
            Dim k As TcpClient = l.AcceptTcpClient()
            Dim w As New Threading.Thread(Sub() Obsluz(k)) With {.IsBackground = True}
            w.Start()
        Loop
    End Sub

    Private Function Polacz() As SqliteConnection
        Polacz = New SqliteConnection("Data Source=" & Path.Combine(Folder, "Optima.db"))
        Polacz.Open()
        Using k As New SqliteCommand("ATTACH DATABASE @p AS CDN", Polacz)
            k.Parameters.AddWithValue("@p", Path.Combine(Folder, "CDN.db"))
            k.ExecuteNonQuery()
        End Using
    End Function

    ''' <summary>Answers one client's packets until it goes.</summary>
    Private Sub Obsluz(k As TcpClient)
        Using s As NetworkStream = k.GetStream(), c As SqliteConnection = Polacz()
            Dim typ As Byte
            Dim d As Byte() = Czytaj(s, typ)
            Do While d IsNot Nothing
                Dim ms As New MemoryStream, w As New BinaryWriter(ms, Encoding.Unicode)
                Select Case typ
                    Case &H12 ' PRELOGIN: VERSION 15.0.2000, ENCRYPTION 2 (not supported)
                        w.Write(New Byte() {0, 0, 11, 0, 6, 1, 0, 17, 0, 1, &HFF, 15, 0, 7, &HD0, 0, 0, 2})
                    Case &H10 ' LOGIN7: any user and password; the database named at offset 68
                        Dim baza As String = Encoding.Unicode.GetString(d, BitConverter.ToUInt16(d, 68), 2 * BitConverter.ToUInt16(d, 70))
                        Token(w, &HAD, {1, &H74, 0, 0, 4}, Tekst("SqlServer", 1), {15, 0, 7, &HD0})
                        Token(w, &HE3, {1}, Tekst(baza, 1), Tekst("master", 1))
                        Done(w, 0, 0)
                    Case &H1 ' SQL batch: the text follows the ALL_HEADERS block
                        Wykonaj(w, c, Encoding.Unicode.GetString(d, BitConverter.ToInt32(d, 0), d.Length - BitConverter.ToInt32(d, 0)))
                    Case Else
                        Blad(w, "Unsupported TDS packet type " & typ)
                End Select
                Wyslij(s, ms.ToArray())
                d = Czytaj(s, typ)
            Loop
        End Using
    End Sub

    ''' <summary>The T-SQL statement in SQLite's dialect.</summary>
    Private Function Dialekt(sql As String) As String
        Dim z As String() = {
            "(?im)^\s*SET\s+\w+\s+(ON|OFF)\s*$", "",
            "(?is)IF\s+NOT\s+EXISTS\s*\(.*?\)\s*CREATE\s+TABLE", "CREATE TABLE IF NOT EXISTS",
            "(?i)\[dbo\]\.", "",
            "(?i)\[int\]\s+IDENTITY\s*\(\s*1\s*,\s*1\s*\)", "INTEGER",
            "(?i)\bCLUSTERED\b", "",
            "(?i)\bWITH\s*\([^)]*\)", "",
            "(?i)\bON\s+\[PRIMARY\]", "",
            "(?i)\bgetdate\(\)", "datetime('now','localtime')"}
        For i As Integer = 0 To z.Length - 1 Step 2
            sql = Regex.Replace(sql, z(i), z(i + 1))
        Next
        Return sql
    End Function

    ''' <summary>Runs the batch and writes its result: COLMETADATA, ROW and DONE, or DONE alone.</summary>
    Private Sub Wykonaj(w As BinaryWriter, c As SqliteConnection, sql As String)
        Try
            Using k As New SqliteCommand(Dialekt(sql), c), r As SqliteDataReader = k.ExecuteReader()
                If r.FieldCount = 0 Then
                    r.Close()
                    Done(w, &H10, Math.Max(r.RecordsAffected, 0))
                    Return
                End If
                Dim wiersze As New List(Of Object())
                Do While r.Read()
                    Dim v(r.FieldCount - 1) As Object
                    r.GetValues(v)
                    For i As Integer = 0 To v.Length - 1
                        ' REAL columns come as Single: read them again at full precision
                        If TypeOf v(i) Is Single Then v(i) = r.GetDouble(i)
                    Next
                    wiersze.Add(v)
                Loop
                ' Each column's kind: 0 INTN 8, 1 FLTN 8, 2 DATETIMN 8, 3 NVARCHAR
                Dim rodzaj(r.FieldCount - 1) As Integer
                w.Write(CByte(&H81))
                w.Write(CUShort(r.FieldCount))
                For i As Integer = 0 To r.FieldCount - 1
                    Dim t As Type = r.GetFieldType(i)
                    For Each v As Object() In wiersze
                        If Not IsDBNull(v(i)) Then t = v(i).GetType() : Exit For
                    Next
                    Select Case Type.GetTypeCode(t)
                        Case TypeCode.Boolean, TypeCode.Byte, TypeCode.Int16, TypeCode.Int32, TypeCode.Int64 : rodzaj(i) = 0
                        Case TypeCode.Single, TypeCode.Double, TypeCode.Decimal : rodzaj(i) = 1
                        Case TypeCode.DateTime : rodzaj(i) = 2
                        Case Else : rodzaj(i) = 3
                    End Select
                    w.Write(0UI)
                    w.Write(CUShort(1))
                    w.Write(New Byte()() {
                        New Byte() {&H26, 8}, New Byte() {&H6D, 8}, New Byte() {&H6F, 8},
                        New Byte() {&HE7, &H40, &H1F, 9, 4, &HD0, 0, &H34}}(rodzaj(i)))
                    w.Write(Tekst(r.GetName(i), 1))
                Next
                For Each v As Object() In wiersze
                    w.Write(CByte(&HD1))
                    For i As Integer = 0 To v.Length - 1
                        If IsDBNull(v(i)) Then
                            If rodzaj(i) = 3 Then w.Write(&HFFFFUS) Else w.Write(CByte(0))
                            Continue For
                        End If
                        Select Case rodzaj(i)
                            Case 0 : w.Write(CByte(8)) : w.Write(Convert.ToInt64(v(i)))
                            Case 1 : w.Write(CByte(8)) : w.Write(Convert.ToDouble(v(i)))
                            Case 2
                                Dim dt As DateTime = v(i)
                                w.Write(CByte(8))
                                w.Write(CInt((dt.Date - #1/1/1900#).Days))
                                w.Write(CInt(Math.Round(dt.TimeOfDay.TotalMilliseconds * 0.3)))
                            Case 3
                                Dim t As Byte() = Encoding.Unicode.GetBytes(Convert.ToString(v(i)))
                                w.Write(CUShort(t.Length))
                                w.Write(t)
                        End Select
                    Next
                Next
                Done(w, &H10, wiersze.Count)
            End Using
        Catch ex As Exception
            Blad(w, ex.Message)
        End Try
    End Sub

    ''' <summary>ERROR, then DONE with its error bit, so that SqlClient raises a SqlException.</summary>
    Private Sub Blad(w As BinaryWriter, komunikat As String)
        Dim m As New MemoryStream, b As New BinaryWriter(m)
        b.Write(50000)
        b.Write(New Byte() {1, 16})
        b.Write(Tekst(komunikat, 2))
        b.Write(Tekst("SqlServer", 1))
        b.Write(CByte(0))
        b.Write(1)
        Token(w, &HAA, m.ToArray())
        Done(w, 2, 0)
    End Sub

    Private Sub Token(w As BinaryWriter, typ As Byte, ParamArray czesci As Byte()())
        w.Write(typ)
        w.Write(CUShort(czesci.Sum(Function(x) x.Length)))
        For Each x As Byte() In czesci
            w.Write(x)
        Next
    End Sub

    Private Sub Done(w As BinaryWriter, status As UShort, ile As Long)
        w.Write(CByte(&HFD))
        w.Write(status)
        w.Write(CUShort(0))
        w.Write(ile)
    End Sub

    ''' <summary>UTF-16 text behind its length in characters, in 1 or 2 bytes.</summary>
    Private Function Tekst(s As String, dl As Integer) As Byte()
        Dim t As Byte() = Encoding.Unicode.GetBytes(s)
        Return BitConverter.GetBytes(CUShort(s.Length)).Take(dl).Concat(t).ToArray()
    End Function

    ''' <summary>One message: the data of its packets up to the one marked last, or Nothing at the end.</summary>
    Private Function Czytaj(s As NetworkStream, ByRef typ As Byte) As Byte()
        Dim ms As New MemoryStream, h(7) As Byte
        Do
            If Not Pelne(s, h) Then Return Nothing
            typ = h(0)
            Dim d(h(2) * 256 + h(3) - 9) As Byte
            If Not Pelne(s, d) Then Return Nothing
            ms.Write(d, 0, d.Length)
        Loop Until (h(1) And 1) = 1
        Return ms.ToArray()
    End Function

    Private Function Pelne(s As NetworkStream, b As Byte()) As Boolean
        Dim n As Integer = 0
        Do While n < b.Length
            Dim r As Integer = s.Read(b, n, b.Length - n)
            If r = 0 Then Return False
            n += r
        Loop
        Return True
    End Function

    ''' <summary>Sends a response in packets of at most 4096 bytes.</summary>
    Private Sub Wyslij(s As NetworkStream, d As Byte())
        Dim i As Integer = 0, nr As Integer = 1
        Do
            Dim n As Integer = Math.Min(4088, d.Length - i)
            s.Write(New Byte() {4, IIf(i + n = d.Length, 1, 0), (n + 8) >> 8, (n + 8) And 255, 0, 0, nr And 255, 0}, 0, 8)
            s.Write(d, i, n)
            i += n : nr += 1
        Loop While i < d.Length
    End Sub
End Module
