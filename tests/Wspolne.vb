Imports System.Collections.Concurrent
Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports Newtonsoft.Json.Linq
Imports Npgsql

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' What the tests share: the program started once, as its start file starts it, on one thread
''' (its default form instances belong to the thread that made them); the company database
''' loaded anew; the Google stand-in on a copy of its spreadsheets.
''' </summary>
Public Module Wspolne

    Public Const KLIENT As String = "jk-import-ro-test.apps.local"
    Public Const SEKRET As String = "sekret-testowy"

    Private ReadOnly Zadania As New BlockingCollection(Of Action)
    Private ReadOnly Watek As Thread = Uruchom_Watek()
    Private Okno As Form1
    Public Arkusze As String
    Private Serwer As Diagnostics.Process

    Public ReadOnly Property Katalog As String = Znajdz_Katalog()

    Private Function Znajdz_Katalog() As String
        Dim K = AppDomain.CurrentDomain.BaseDirectory
        Do Until Directory.Exists(Path.Combine(K, "stubs"))
            K = Path.GetDirectoryName(K.TrimEnd("/"c))
        Loop
        Return K
    End Function

    Private Function Uruchom_Watek() As Thread
        Dim W As New Thread(Sub()
                                Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("pl-PL")
                                For Each Zadanie In Zadania.GetConsumingEnumerable()
                                    Zadanie()
                                Next
                            End Sub) With {.IsBackground = True}
        W.SetApartmentState(ApartmentState.STA)
        W.Start()
        Return W
    End Function

    ''' <summary>Runs a test on the program's thread and passes its failure on.</summary>
    Public Sub W_Programie(Test As Action(Of Form1))
        Dim Blad As Exception = Nothing
        Using Koniec As New ManualResetEventSlim
            Zadania.Add(Sub()
                            Try
                                Test(Program())
                            Catch ex As Exception
                                Blad = ex
                            End Try
                            Koniec.Set()
                        End Sub)
            Koniec.Wait()
        End Using
        If Blad IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(Blad).Throw()
    End Sub

    ''' <summary>The main window, made by the start file's OnCreateMainForm and shown.</summary>
    Private Function Program() As Form1
        If Okno IsNot Nothing Then Status_Wyczysc() : Return Okno
        Zaladuj_Baze()
        Uruchom_Google()
        Dim Aplikacja As New Global.JK_Import_RO_Callanor.My.MyApplication
        Dim Typ = GetType(Microsoft.VisualBasic.ApplicationServices.WindowsFormsApplicationBase)
        Typ.GetMethod("OnCreateMainForm", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Aplikacja, Nothing)
        Okno = Typ.GetProperty("MainForm", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Aplikacja)
        Okno.Show()
        Application.DoEvents()
        Return Okno
    End Function

    Public Sub Zaladuj_Baze()
        Using Polaczenie As New NpgsqlConnection("Host=127.0.0.1;Port=54329;Username=postgres;Database=cdn_firma"),
              Polecenie As New NpgsqlCommand(File.ReadAllText(Path.Combine(Katalog, "stubs/Optima/cdn_firma.sql")), Polaczenie)
            Polaczenie.Open()
            Polecenie.ExecuteNonQuery()
        End Using
    End Sub

    Public Function Zapytanie(Sql As String) As DataTable
        Dim Wynik As New DataTable
        Using Adapter As New NpgsqlDataAdapter(Sql, "Host=127.0.0.1;Port=54329;Username=postgres;Database=cdn_firma")
            Adapter.Fill(Wynik)
        End Using
        Return Wynik
    End Function

    Private Sub Uruchom_Google()
        Arkusze = Path.Combine(Path.GetTempPath(), "jk_arkusze_" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(Arkusze)
        For Each Plik In Directory.GetFiles(Path.Combine(Katalog, "stubs/Google/data"))
            File.Copy(Plik, Path.Combine(Arkusze, Path.GetFileName(Plik)))
        Next
        Dim Wolny As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        Wolny.Start()
        Dim Port = CType(Wolny.LocalEndpoint, Net.IPEndPoint).Port
        Wolny.Stop()
        ' Its log goes to a file, so no pipe of the test run stays open behind it.
        Serwer = Diagnostics.Process.Start(New ProcessStartInfo("sh", "-c ""exec mono '" & Path.Combine(Katalog, "stubs/Google/bin/Debug/net48/Google.exe") &
                                                                 "' " & Port & " '" & Arkusze & "' " & KLIENT & " " & SEKRET & " > '" & Arkusze & ".log' 2>&1""") With {.UseShellExecute = False})
        AddHandler AppDomain.CurrentDomain.ProcessExit, Sub() Serwer.Kill()
        Environment.SetEnvironmentVariable("GOOGLE_STANDIN_URL", "http://127.0.0.1:" & Port)
        Environment.SetEnvironmentVariable("BROWSER", Path.Combine(Katalog, "stubs/Google/przegladarka.sh"))
        Thread.Sleep(1500)
    End Sub

    ''' <summary>Writes a spreadsheet for the Google stand-in: rows from row 1, cells as strings.</summary>
    Public Sub Zapisz_Arkusz(Id As String, ParamArray Wiersze As String()())
        File.WriteAllText(Path.Combine(Arkusze, Id & ".json"), New JObject(New JProperty("MAIN CALCULATOR SHEET", JArray.FromObject(Wiersze))).ToString)
    End Sub

    Public Function Odczytaj_Arkusz(Id As String) As JArray
        Return JObject.Parse(File.ReadAllText(Path.Combine(Arkusze, Id & ".json")))("MAIN CALCULATOR SHEET")
    End Function

    ''' <summary>Sets the parameters the Google load reads, on top of the defaults.</summary>
    Public Sub Ustaw_Google(Arkusz As String, Optional Sekret As String = SEKRET, Optional Zakres As String = "A4:DA9")
        JK_Rejestry.Rejestr_Zapisz("GOOGLE_CLIENT_ID", KLIENT)
        JK_Rejestry.Rejestr_Zapisz("OOGLE_CLIENT_SECRET", Sekret)
        JK_Rejestry.Rejestr_Zapisz("GOOGLE_Sheet_ID", Arkusz)
        JK_Rejestry.Rejestr_Zapisz("Zakres wierszy zawierający dane", Zakres)
    End Sub

    Public Function Status() As String
        Return If(Module_Form_Status._Form_Status Is Nothing, "", Module_Form_Status._Form_Status.RTB_Opis.Text)
    End Function

    Public Sub Status_Wyczysc()
        If Module_Form_Status._Form_Status IsNot Nothing Then Module_Form_Status._Form_Status.RTB_Opis.Clear()
    End Sub

    ''' <summary>
    ''' Runs an action that may open modal windows; each open window of type T is handed to Krok
    ''' (which closes it) while the action waits on it. Returns the texts of the messages closed.
    ''' </summary>
    Public Function Z_Oknami(Of T As Form)(Akcja As Action, Optional Krok As Action(Of T) = Nothing) As List(Of String)
        Dim Teksty As New List(Of String)
        Dim Obsluzone As New HashSet(Of Form)
        Dim Zegar As New Windows.Forms.Timer With {.Interval = 300}
        AddHandler Zegar.Tick, Sub()
                                   For Each Otwarte In Application.OpenForms.OfType(Of T).Where(Function(f) f.Modal).ToList
                                       ' A window still open after its step is closed, so a broken step fails the test instead of hanging it.
                                       If Obsluzone.Add(Otwarte) Then Teksty.Add(Tekst(Otwarte)) Else Otwarte.Close() : Continue For
                                       If Krok Is Nothing Then Otwarte.Close() Else Krok(Otwarte)
                                   Next
                               End Sub
        Zegar.Start()
        Try
            Akcja()
        Finally
            Zegar.Stop()
            Zegar.Dispose()
        End Try
        Return Teksty
    End Function

    Private Function Tekst(Kontrolka As Control) As String
        Return Kontrolka.Text & " " & String.Join(" ", Kontrolka.Controls.Cast(Of Control).Select(AddressOf Tekst))
    End Function

    ''' <summary>The header row of the sample sheet, and a data row built from column → value pairs.</summary>
    Public ReadOnly Naglowki As String() = {"Zlecenie", "date", "Data realizacji", "Nr zamowienia klienta", "Kod Nabywcy (OPTIMA)", "Kod Odbiorcy (OPTIMA)", "Waluta", "Kod towaru (OPTIMA)", "Nr of pcs.", "TOTAL PRICE / PIECE", "Total KG", "TOTAL PRICE / KG", "Total price for 1 pcs finish machined", "opis wymiarów", "Opisy dodatkowe", "Alloy", "OD1", "Tydzien wykonania", "3.1+HB", "3.1+HB description", "PT TEST", "PT TEST description", "Transport", "Transport description", "Nr RO"}

    Public Function Wiersz(Zlecenie As String, Numer As String, Kod_Towaru As String, ParamArray Inne As String()) As String()
        Dim Komorki = Enumerable.Repeat("", Naglowki.Length).ToArray
        Komorki(0) = Zlecenie : Komorki(1) = "2026-12-01" : Komorki(2) = "2026-12-20" : Komorki(3) = Numer
        Komorki(4) = "KLIENT1" : Komorki(5) = "KLIENT1" : Komorki(6) = "PLN" : Komorki(7) = Kod_Towaru : Komorki(8) = "1" : Komorki(9) = "10"
        For i = 0 To Inne.Length - 1 Step 2
            Komorki(Array.IndexOf(Naglowki, Inne(i))) = Inne(i + 1)
        Next
        Return Komorki
    End Function

    ''' <summary>A spreadsheet of title, blank row, headers and the given data rows, loaded through the Google button.</summary>
    Public Sub Wczytaj_Z_Google(Program As Form1, Id As String, ParamArray Dane As String()())
        Zapisz_Arkusz(Id, {New String() {"MAIN CALCULATOR SHEET"}, New String() {}, Naglowki}.Concat(Dane).ToArray)
        Ustaw_Google(Id, Zakres:="A4:DA" & (3 + Dane.Length))
        Program.Button_Wczytaj_Google.PerformClick()
    End Sub

End Module
