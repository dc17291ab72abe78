Imports System.IO

' Writing and checking cards and reading the event log, against the stand-in controller.
Public Class KontrolerTesty
    Implements IDisposable

    ''' <summary>
    ''' The form is My.Forms' default instance; Dispose sets it back to Nothing, so the next test's
    ''' constructor gets a new Program instead of the closed one.
    ''' </summary>
    Private ReadOnly Okno As Program
    ''' <summary>
    ''' Today's date as yyyyMMdd, the name of both event log files. It is taken once, when the test
    ''' class is built.
    ''' </summary>
    Private ReadOnly Dzis As String = Now.ToString("yyyyMMdd")

    Public Sub New()
        NowyFolder()
        DodajOsobe("Nowak", "0000AAAA")
        DodajOsobe("Kowalski", "1234ABCD")
        Podlacz("kontroler", "/dev/ttyUSB1", Path.GetFullPath("drzwi.txt"))
        SaveSetting(My.Application.Info.Title, "Properties", "PortUSB", "/dev/ttyUSB1")
        Okno = My.Forms.Program
        Okno.Show()
        Okno.Klawisz_Polacz.PerformClick()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Okno.Close()
        My.Forms.Program = Nothing
        Odlacz()
    End Sub

    ' The card and permissions the controller holds at a slot.
    Private Function Slot(ByVal Adres As Integer) As String
        ' Sends command &HB6 with no data, with the slot number as the address. The eight answer
        ' bytes from index 3 come back as 16 hex digits without dashes: the four card bytes, then
        ' four more.
        Return BitConverter.ToString(Ramka(&HB6, {}, Adres), 3, 8).Replace("-", "")
    End Function

    <Fact>
    Public Sub Zapisz_wpisuje_karte_do_kontrolera()
        ' The new person is the third one, so their card lands in slot 2, after the two added by
        ' the constructor.
        Okno.Klawisz_Nowa_pozycja.PerformClick()
        Okno.edycjaNazwisko.Text = "Wiśniewska"
        Okno.edycjaKarta.Text = "00AB12CD"
        Assert.Equal({"Polecenie wykonane"}, Komunikaty(AddressOf Okno.Klawisz_Zapisz.PerformClick))
        Assert.Equal("00AB12CD7F0024FF", Slot(2))
    End Sub

    <Fact>
    Public Sub Sprawdz_karte_pokazuje_obie_karty()
        ' Writes card 55556666 straight into slot 1 (Kowalski, row 1), behind the program's back.
        ' The controller's card now differs from the database's 1234ABCD, and the message shows
        ' both.
        Ramka(&HBF, {&H55, &H55, &H66, &H66, &H7F, 0, &H24, &HFF}, 1)
        Okno.TabelaZa.CurrentCell = Okno.TabelaZa.Rows(1).Cells(0)
        Wywolaj(Okno, "TabelaZa_Click")
        Assert.Equal({"Komputer  - Karta: 1234ABCD" & vbCrLf & "Kontroler   - Karta: 55556666"}, Komunikaty(AddressOf Okno.Klawisz_Sprawdz_karte.PerformClick))
        ' The test expects the person to be no longer pointed after the first check, so a second
        ' click only asks for one.
        Assert.Equal({"Proszę wskazać osobę"}, Komunikaty(AddressOf Okno.Klawisz_Sprawdz_karte.PerformClick))
    End Sub

    <Fact>
    Public Sub Wpisz_karty_wpisuje_wszystkie_osoby()
        Assert.Equal({"Karty zostały wpisane"}, Komunikaty(AddressOf Okno.Klawisz_Wpisz_karty.PerformClick))
        Assert.Equal("0000AAAA7F0024FF", Slot(0))
        Assert.Equal("1234ABCD7F0024FF", Slot(1))
        ' Each staff row's L0 column gets the same four bytes that follow the card in its slot.
        Assert.Equal({"7F0024FF", "7F0024FF"}, Zapytaj("SELECT L0 FROM zaloga ORDER BY Lp").Select(Function(w) w(0)))
    End Sub

    ' With the controller gone, or the database, the run ends and says it failed.
    <Theory>
    <InlineData(True)>
    <InlineData(False)>
    Public Sub Wpisz_karty_zglasza_blad(ByVal BezBazy As Boolean)
        ' Deleting the database and killing the controller both end in the same message.
        If BezBazy Then File.Delete(Baza) Else Odlacz()
        Assert.Equal({"Błąd wpisywania - proszę sprawdzić czy urządzenie jest podłączone"}, Komunikaty(AddressOf Okno.Klawisz_Wpisz_karty.PerformClick))
    End Sub

    ' Run on a clock that reaches midnight while the run waits for the controller's answer.
    <Fact, Trait("Zegar", "polnoc")>
    Public Sub Wpisz_karty_o_polnocy()
        ' Timer counts seconds since midnight. The test only runs between 80000 and 86397 and
        ' waits until 86398, two seconds before 86400, so the wait for the missing controller's
        ' answer crosses midnight.
        Odlacz()
        Assert.InRange(Timer, 80000, 86397)
        Do While Timer < 86398
            Threading.Thread.Sleep(50)
        Loop
        Assert.Equal({"Błąd wpisywania - proszę sprawdzić czy urządzenie jest podłączone"}, Komunikaty(AddressOf Okno.Klawisz_Wpisz_karty.PerformClick))
    End Sub

    <Fact>
    Public Sub Czytaj_zdarzenia_zapisuje_je_i_kasuje_w_kontrolerze()
        ' Keeps at least ten seconds before the minute turns, so Czas below matches the minute
        ' written to the log.
        Do While Now.Second > 50
            Threading.Thread.Sleep(500)
        Loop
        File.AppendAllText("drzwi.txt", "1234ABCD" & vbLf & "0000AAAA" & vbLf)
        Threading.Thread.Sleep(500)
        Dim Czas As String = Now.ToString("yyyy-MM-dd  HH:mm")
        Assert.Empty(Komunikaty(AddressOf Okno.Klawisz_Czytaj_zdarzenia.PerformClick))
        ' Each DS30 log line is the card, two spaces, then the date and time two spaces apart. The
        ' lines come in door-file order. The Rptxt file is checked only for its line count.
        Assert.Equal({"1234ABCD  " & Czas, "0000AAAA  " & Czas}, File.ReadAllLines("C:\Zalvanix\DS30\" & Dzis & ".txt"))
        Assert.Equal(2, File.ReadAllLines("C:\Zalvanix\Rptxt\" & Dzis & ".txt").Length)
        ' After the run, byte 3 of the &HAF answer is 0.
        Assert.Equal(0, Ramka(&HAF, {}, 0)(3))
    End Sub

    <Fact>
    Public Sub Czytaj_zdarzenia_bez_zdarzen_konczy_po_liczbie()
        ' With no events, DoOdczytania shows 0 and no DS30 log for today is created.
        Okno.Klawisz_Czytaj_zdarzenia.PerformClick()
        Assert.Equal("0", Okno.DoOdczytania.Text)
        Assert.False(File.Exists("C:\Zalvanix\DS30\" & Dzis & ".txt"))
    End Sub

End Class
