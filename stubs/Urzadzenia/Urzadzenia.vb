' Stand-in for the two devices DS30 talks to over serial ports, which these machines lack: the
' USB desk card reader (8-byte frames) and the DS-200 door access controller (16-byte frames).
' It answers on its end of a serial link (a socat pseudo-terminal pair):
'   Urzadzenia.exe czytnik <port> <file with the card lying on the reader, 8 hex digits>
'   Urzadzenia.exe kontroler <port> <door file: each line appended, a card shown, is an event>
Module Urzadzenia

    Private Port As FileStream
    Private ReadOnly Bufor As New List(Of Byte)

    ' The controller's memory: its clock runs from the machine's time plus Przesuniecie.
    Private Przesuniecie As TimeSpan = TimeSpan.Zero
    Private ReadOnly Karty As New Dictionary(Of Integer, Byte())
    Private ReadOnly Zdarzenia As New List(Of Byte())
    Private LiniiDrzwi As Integer

    Sub Main(ByVal Argumenty As String())
        Port = New FileStream(Argumenty(1), FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite, 1)
        If Argumenty(0) = "kontroler" Then
            LiniiDrzwi = Drzwi(Argumenty(2)).Length
            Dim Obserwator As New Threading.Thread(Sub() Obserwuj_drzwi(Argumenty(2)))
            Obserwator.IsBackground = True
            Obserwator.Start()
        End If
        Console.WriteLine("gotowy")
        Do
            Dim Bajt As Integer = Port.ReadByte()
            If Bajt < 0 Then Exit Do
            Bufor.Add(CByte(Bajt))
            SyncLock Zdarzenia
                If Argumenty(0) = "czytnik" Then Czytnik(Argumenty(2)) Else Kontroler()
            End SyncLock
        Loop
    End Sub

    Private Sub Wyslij(ByVal Dane As Byte())
        Port.Write(Dane, 0, Dane.Length)
        Port.Flush()
    End Sub

    ' Reader commands: EB BB, '{' (are you the reader) or 9B (the card on it), five zeros.
    Private Sub Czytnik(ByVal PlikKarty As String)
        Do While Bufor.Count >= 8
            Dim Polecenie As Byte = Bufor(2)
            If Bufor(0) = &HEB And Bufor(1) = &HBB And (Polecenie = &H7B Or Polecenie = &H9B) And Bufor.GetRange(3, 5).TrueForAll(Function(b) b = 0) Then
                Bufor.RemoveRange(0, 8)
                If Polecenie = &H7B Then
                    Wyslij(New Byte() {&HEA, 0, 1, 2, 3, 4, 0, 0})
                Else
                    Dim Karta As String = If(File.Exists(PlikKarty), File.ReadAllText(PlikKarty).Trim(), "")
                    Dim Odpowiedz(7) As Byte
                    Odpowiedz(0) = &HEA
                    If Karta.Length = 8 Then Array.Copy(Bajty(Karta), 0, Odpowiedz, 2, 4)
                    Wyslij(Odpowiedz)
                End If
            Else
                Bufor.RemoveAt(0)
            End If
        Loop
    End Sub

    ' Controller frames: EB BB, command, gate, nine data bytes, address high and low, and the sum of
    ' the first fifteen mod 256.
    Private Sub Kontroler()
        Do While Bufor.Count >= 16
            Dim Ramka As Byte() = Bufor.GetRange(0, 16).ToArray()
            If Ramka(0) = &HEB And Ramka(1) = &HBB And Suma(Ramka) = Ramka(15) Then
                Bufor.RemoveRange(0, 16)
                Wyslij(Odpowiedz(Ramka))
            Else
                Bufor.RemoveAt(0)
            End If
        Loop
    End Sub

    Private Function Odpowiedz(ByVal Ramka As Byte()) As Byte()
        Dim Wynik(15) As Byte
        Wynik(0) = &HEB
        Wynik(1) = &HC6
        Wynik(2) = Ramka(2)
        Select Case Ramka(2)
            Case &HAA ' ustaw zegar: rok, miesiąc + 32 * (dzień tygodnia - 1), dzień, godzina, minuta
                Dim Ustawiony As New DateTime(2000 + Bcd(Ramka(4)), Bcd(Ramka(5) Mod 32), Bcd(Ramka(6)), Bcd(Ramka(7)), Bcd(Ramka(8)), 0)
                Przesuniecie = Ustawiony - DateTime.Now.AddSeconds(-DateTime.Now.Second)
                Stan(Wynik)
            Case &HAF ' test linii
                Stan(Wynik)
            Case &HBF ' wpisz kartę i uprawnienia pod adres
                Karty(Ramka(13) * 256 + Ramka(14)) = Ramka.Skip(4).Take(8).ToArray()
                Array.Copy(Karty(Ramka(13) * 256 + Ramka(14)), 0, Wynik, 3, 8)
            Case &HB6 ' co jest pod adresem
                If Karty.ContainsKey(Ramka(13) * 256 + Ramka(14)) Then Array.Copy(Karty(Ramka(13) * 256 + Ramka(14)), 0, Wynik, 3, 8)
            Case &HB1 ' zdarzenie pod adresem, 8 kroków adresu na zdarzenie
                If (Ramka(13) * 256 + Ramka(14)) \ 8 < Zdarzenia.Count Then Array.Copy(Zdarzenia((Ramka(13) * 256 + Ramka(14)) \ 8), 0, Wynik, 3, 9)
            Case &HA1 ' kasuj zdarzenia
                Zdarzenia.Clear()
        End Select
        Wynik(15) = Suma(Wynik)
        Return Wynik
    End Function

    ' The event log's size in bytes, low then high, and the clock: year, month, day, hour, minute.
    Private Sub Stan(ByVal Wynik As Byte())
        Dim Rozmiar As Integer = Zdarzenia.Count * 8
        Wynik(3) = CByte(Rozmiar Mod 256)
        Wynik(4) = CByte(Rozmiar \ 256)
        Array.Copy(Czas(), 0, Wynik, 5, 5)
    End Sub

    Private Function Czas() As Byte()
        Dim Teraz As DateTime = DateTime.Now + Przesuniecie
        Return New Byte() {DoBcd(Teraz.Year Mod 100), DoBcd(Teraz.Month), DoBcd(Teraz.Day), DoBcd(Teraz.Hour), DoBcd(Teraz.Minute)}
    End Function

    Private Sub Obserwuj_drzwi(ByVal PlikDrzwi As String)
        Do
            Dim Linie As String() = Drzwi(PlikDrzwi)
            SyncLock Zdarzenia
                For i As Integer = LiniiDrzwi To Linie.Length - 1
                    If Linie(i).Trim().Length = 8 Then
                        Dim Zdarzenie(8) As Byte
                        Array.Copy(Bajty(Linie(i).Trim()), Zdarzenie, 4)
                        Array.Copy(Czas(), 0, Zdarzenie, 4, 5)
                        Zdarzenia.Add(Zdarzenie)
                    End If
                Next
                LiniiDrzwi = Math.Max(LiniiDrzwi, Linie.Length)
            End SyncLock
            Threading.Thread.Sleep(100)
        Loop
    End Sub

    Private Function Drzwi(ByVal PlikDrzwi As String) As String()
        If Not File.Exists(PlikDrzwi) Then Return New String() {}
        Return File.ReadAllLines(PlikDrzwi)
    End Function

    Private Function Suma(ByVal Ramka As Byte()) As Byte
        Dim Wynik As Integer = 0
        For i As Integer = 0 To 14
            Wynik += Ramka(i)
        Next
        Return CByte(Wynik Mod 256)
    End Function

    ' "12345678" is 12 34 56 78.
    Private Function Bajty(ByVal Hex As String) As Byte()
        Return New Byte() {Convert.ToByte(Hex.Substring(0, 2), 16), Convert.ToByte(Hex.Substring(2, 2), 16), Convert.ToByte(Hex.Substring(4, 2), 16), Convert.ToByte(Hex.Substring(6, 2), 16)}
    End Function

    ' A number written so that its hex digits read as the decimal number: 26 as 26 hex.
    Private Function DoBcd(ByVal Liczba As Integer) As Byte
        Return CByte((Liczba \ 10) * 16 + Liczba Mod 10)
    End Function

    Private Function Bcd(ByVal Bajt As Byte) As Integer
        Return (Bajt \ 16) * 10 + Bajt Mod 16
    End Function

End Module
