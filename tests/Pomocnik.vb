' Test helpers: a working folder laid out as Start leaves it, message boxes answered from a
' Forms timer so that a job that shows one does not hang the run, and the stand-in reader and
' controller linked to /dev/ttyUSB0 and /dev/ttyUSB1 as ./ds30 start links them.
Imports System.Diagnostics
Imports System.IO
Imports System.IO.Ports
Imports System.Reflection
Imports System.Windows.Forms
Imports Mono.Data.Sqlite

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Module Pomocnik

    Public Const Baza As String = "C:\Zalvanix\DS30\zalvanix.mdb"

    ' A fresh working folder with the database copied from Wz.mdb, as Start copies it.
    Public Sub NowyFolder()
        Dim Folder As String = Path.Combine(Path.GetTempPath(), "ds30-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Folder)
        Directory.SetCurrentDirectory(Folder)
        Directory.CreateDirectory("C:\Zalvanix")
        Directory.CreateDirectory("C:\Zalvanix\DS30")
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Wz.mdb"), Baza)
        string_bazy = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source= C:\Zalvanix\DS30\zalvanix.mdb;Jet OLEDB:Database Password=DB_PASSWORD_PLACEHOLDER"
        Autonumer = "99999"
    End Sub

    Public Function Zapytaj(ByVal Sql As String, ParamArray Wartosci() As Object) As List(Of Object())
        Dim Wynik As New List(Of Object())
        Using Polaczenie As New SqliteConnection("Data Source=" & Path.GetFullPath(Baza))
            Polaczenie.Open()
            Using Polecenie As New SqliteCommand(Sql, Polaczenie)
                For i As Integer = 0 To Wartosci.Length - 1
                    Polecenie.Parameters.AddWithValue("@" & i, Wartosci(i))
                Next
                Using Czytnik = Polecenie.ExecuteReader()
                    While Czytnik.Read()
                        Dim Wiersz(Czytnik.FieldCount - 1) As Object
                        Czytnik.GetValues(Wiersz)
                        Wynik.Add(Wiersz)
                    End While
                End Using
            End Using
        End Using
        Return Wynik
    End Function

    Public Sub DodajOsobe(ByVal Nazwisko As String, ByVal Karta As String)
        Zapytaj("INSERT INTO zaloga (Nazwisko, NumKarty) VALUES (@0, @1)", Nazwisko, Karta)
    End Sub

    ' Runs the job; every message box it shows is read and answered (Yes where it asks).
    Public Function Komunikaty(ByVal Praca As Action, Optional ByVal Odpowiedz As DialogResult = DialogResult.Yes) As List(Of String)
        Dim Teksty As New List(Of String)
        Dim Zegar As New Timer With {.Interval = 50}
        AddHandler Zegar.Tick, Sub()
                                   For Each Okno As Form In Application.OpenForms.Cast(Of Form).ToList()
                                       If Okno.GetType().Name = "MessageBoxForm" Then
                                           Teksty.Add(CStr(Okno.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Okno)))
                                           Okno.DialogResult = If(Okno.GetType().GetField("msgbox_buttons", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Okno).ToString() = "OK", DialogResult.OK, Odpowiedz)
                                       End If
                                   Next
                               End Sub
        Zegar.Start()
        Try
            Praca()
        Finally
            Zegar.Stop()
            Zegar.Dispose()
        End Try
        Return Teksty
    End Function

    Public Sub Wywolaj(ByVal Obiekt As Object, ByVal Nazwa As String)
        Obiekt.GetType().GetMethod(Nazwa, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Obiekt, If(Obiekt.GetType().GetMethod(Nazwa, BindingFlags.NonPublic Or BindingFlags.Instance).GetParameters().Length = 0, Nothing, New Object() {Obiekt, EventArgs.Empty}))
    End Sub

    Public Function Pole(ByVal Obiekt As Object, ByVal Nazwa As String) As Object
        Return Obiekt.GetType().GetField(Nazwa, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Obiekt)
    End Function

    Private ReadOnly Procesy As New List(Of Process)
    Private ReadOnly Linki As New List(Of String)

    ' A socat link from Port to the device end it returns.
    Private Function Lacze(ByVal Urzadzenie As String, ByVal Port As String) As String
        Dim Koniec As String = Path.Combine(Path.GetTempPath(), "ds30-" & Urzadzenie)
        Linki.AddRange({Port, Koniec})
        File.Delete(Port)
        File.Delete(Koniec)
        Procesy.Add(Process.Start("socat", "pty,link=" & Port & ",raw,echo=0 pty,link=" & Koniec & ",raw,echo=0"))
        Do Until File.Exists(Port) And File.Exists(Koniec)
            Threading.Thread.Sleep(20)
        Loop
        Return Koniec
    End Function

    ' Urzadzenie: czytnik or kontroler; Plik: the card on the reader, or the controller's door.
    Public Sub Podlacz(ByVal Urzadzenie As String, ByVal Port As String, ByVal Plik As String)
        Dim Koniec As String = Lacze(Urzadzenie, Port)
        Dim Info As New ProcessStartInfo("mono", String.Join(" ", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Urzadzenia.exe"), Urzadzenie, Koniec, Plik))
        Info.UseShellExecute = False
        Info.RedirectStandardOutput = True
        Procesy.Add(Process.Start(Info))
        Procesy.Last().StandardOutput.ReadLine()
    End Sub

    ' A controller of the test's own, for answers the stand-in never gives: each frame it is sent
    ' is answered with what Odpowiedz returns for it, or not at all for Nothing.
    Public Sub Podlacz(ByVal Port As String, ByVal Odpowiedz As Func(Of Byte(), Byte()))
        Dim Strumien As New FileStream(Lacze("wlasny", Port), FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite, 1)
        Dim Watek As New Threading.Thread(
            Sub()
                Dim Bufor As New List(Of Byte)
                Try
                    Do
                        Bufor.Add(CByte(Strumien.ReadByte()))
                        If Bufor.Count = 16 Then
                            If Bufor(0) = &HEB And Bufor(1) = &HBB And Bufor.Take(15).Sum(Function(b) CInt(b)) Mod 256 = Bufor(15) Then
                                Dim Wynik As Byte() = Odpowiedz(Bufor.ToArray())
                                If Wynik IsNot Nothing Then Strumien.Write(Wynik, 0, 16)
                                Bufor.Clear()
                            Else
                                Bufor.RemoveAt(0)
                            End If
                        End If
                    Loop
                Catch
                    ' The link is gone.
                End Try
            End Sub)
        Watek.IsBackground = True
        Watek.Start()
    End Sub

    ' A controller's answer: the bytes given, zeros, and the sum of the first fifteen mod 256.
    Public Function Odpowiedz(ParamArray Bajty() As Byte) As Byte()
        Dim Wynik(15) As Byte
        Array.Copy(Bajty, Wynik, Bajty.Length)
        Wynik(15) = CByte(Wynik.Take(15).Sum(Function(b) CInt(b)) Mod 256)
        Return Wynik
    End Function

    Public Sub Odlacz()
        For Each Proces As Process In Enumerable.Reverse(Procesy)
            If Not Proces.HasExited Then Proces.Kill()
            Proces.WaitForExit()
        Next
        Procesy.Clear()
        For Each Link As String In Linki
            File.Delete(Link)
        Next
    End Sub

    ' One frame sent to the controller from outside the program; its 16-byte answer.
    Public Function Ramka(ByVal Polecenie As Byte, ByVal Dane As Byte(), ByVal Adres As Integer) As Byte()
        Dim Wysylam As New List(Of Byte) From {&HEB, &HBB, Polecenie, 0}
        Wysylam.AddRange(Dane)
        Wysylam.AddRange(New Byte(8 - Dane.Length) {})
        Wysylam.Add(CByte(Adres \ 256))
        Wysylam.Add(CByte(Adres Mod 256))
        Wysylam.Add(CByte(Wysylam.Sum(Function(b) CInt(b)) Mod 256))
        Dim Odpowiedz(15) As Byte
        Using Port As New SerialPort("/dev/ttyUSB1")
            Port.Open()
            Port.Write(Wysylam.ToArray(), 0, 16)
            Port.ReadTimeout = 2000
            For i As Integer = 0 To 15
                Odpowiedz(i) = CByte(Port.ReadByte())
            Next
        End Using
        Return Odpowiedz
    End Function

End Module
