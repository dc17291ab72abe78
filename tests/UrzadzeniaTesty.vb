Imports System.IO
Imports System.Windows.Forms

' Finding the reader, reading a card, connecting to the controller and setting its clock, with the
' stand-ins on serial links.
Public Class UrzadzeniaTesty
    Implements IDisposable

    ''' <summary>
    ''' Set only by Otworz; Dispose closes it only when it was set.
    ''' </summary>
    Private Okno As Program
    Private ReadOnly PlikKarty As String

    Public Sub New()
        NowyFolder()
        PlikKarty = Path.GetFullPath("karta.txt")
        ' An empty remembered port, so no test starts with a known controller port.
        SaveSetting(My.Application.Info.Title, "Properties", "PortUSB", "")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Okno IsNot Nothing Then Okno.Close()
        My.Forms.Program = Nothing
        Odlacz()
    End Sub

    Private Sub Otworz(ByVal Czytnik As Boolean, ByVal Kontroler As Boolean)
        If Czytnik Then Podlacz("czytnik", "/dev/ttyUSB0", PlikKarty)
        If Kontroler Then Podlacz("kontroler", "/dev/ttyUSB1", Path.GetFullPath("drzwi.txt"))
        Okno = My.Forms.Program
        Okno.Show()
    End Sub

    ' The computer's clock as the controller shows it, now or a few seconds ago.
    Private Function Zegar(ByVal Przed As String, ByVal Format As String) As String()
        ' Gives two strings, for now and for ten seconds ago, so a minute that turns between the
        ' program's read and this check still passes. For example, at 10:30:05 the two times are
        ' 10:30 and 10:29.
        Return {Przed & Now.ToString(Format), Przed & Now.AddSeconds(-10).ToString(Format)}
    End Function

    <Theory>
    <InlineData(True)>
    <InlineData(False)>
    Public Sub Otwarcie_znajduje_czytnik(ByVal Czytnik As Boolean)
        Otworz(Czytnik, False)
        Assert.Equal(Czytnik, Okno.Klawisz_Czytaj.Enabled)
    End Sub

    <Theory>
    <InlineData("12345678", "12345678")>
    <InlineData("", "")>
    Public Sub Czytaj_wpisuje_karte_z_czytnika(ByVal NaCzytniku As String, ByVal Karta As String)
        ' The card file is written before the reader is linked. An empty file leaves the card
        ' field empty.
        File.WriteAllText(PlikKarty, NaCzytniku)
        Otworz(True, False)
        Okno.Klawisz_Czytaj.PerformClick()
        Assert.Equal(Karta, Okno.edycjaKarta.Text)
    End Sub

    <Fact>
    Public Sub Polacz_znajduje_kontroler_i_pokazuje_jego_zegar()
        Otworz(True, True)
        ' The first click shows no message and saves the port it found. A second click is made
        ' before the gate row and the clock text are checked.
        Assert.Empty(Komunikaty(AddressOf Okno.Klawisz_Polacz.PerformClick))
        Assert.Equal("/dev/ttyUSB1", GetSetting(My.Application.Info.Title, "Properties", "PortUSB", ""))
        Okno.Klawisz_Polacz.PerformClick()
        Assert.Equal({"0", "USB", "1", "C6"}, Zapytaj("SELECT Num, Transmisja, Status, Typ FROM gate").Single())
        Assert.Contains(Okno.Typ_Urzadzenia.Text, Zegar("DS-200   ", "dd-MM-yyyy   HH:mm"))
        Assert.True(Okno.Klawisz_Czytaj_zdarzenia.Enabled)
    End Sub

    ' A DS-2400 (C0) connects as the DS-200 does; a C2 answer (no device on the line) does not.
    <Theory>
    <InlineData(&HC0, "DS-2400   16-12-2026   10:30", "1")>
    <InlineData(&HC2, "", Nothing)>
    Public Sub Polacz_wedlug_typu_urzadzenia(ByVal Typ As Integer, ByVal Tekst As String, ByVal Status As String)
        SaveSetting(My.Application.Info.Title, "Properties", "PortUSB", "/dev/ttyUSB1")
        ' Each frame is answered with the type at byte 1 and its own command echoed at byte 2.
        ' Bytes 5 to 9 are 26 12 16 10 30, which the C0 case shows as 16-12-2026 10:30: each
        ' byte's two hex digits are read as a decimal number.
        Podlacz("/dev/ttyUSB1", Function(Ramka) Odpowiedz(&HEB, CByte(Typ), Ramka(2), 0, 0, &H26, &H12, &H16, &H10, &H30))
        Otworz(False, False)
        Assert.Empty(Komunikaty(AddressOf Okno.Klawisz_Polacz.PerformClick))
        Assert.Equal(Tekst, Okno.Typ_Urzadzenia.Text)
        ' For C2 the Status column is expected to be DBNull.
        Assert.Equal(If(Status, CObj(DBNull.Value)), Zapytaj("SELECT Status FROM gate").Single()(0))
    End Sub

    ' No controller, or on the last port a device of a type that is no controller's.
    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub Polacz_bez_kontrolera(ByVal InneUrzadzenie As Boolean)
        ' A reply of type C1 on /dev/ttyUSB1; in the other case nothing is linked there at all.
        If InneUrzadzenie Then Podlacz("/dev/ttyUSB1", Function(Ramka) Odpowiedz(&HEB, &HC1, Ramka(2)))
        Otworz(True, False)
        Assert.Equal({"Urządzenie nie jest podłączone do komputera"}, Komunikaty(AddressOf Okno.Klawisz_Polacz.PerformClick))
        ' The default "x" tells a missing setting apart from the empty string the program must
        ' leave.
        Assert.Equal("", GetSetting(My.Application.Info.Title, "Properties", "PortUSB", "x"))
    End Sub

    <Fact>
    Public Sub Ustaw_czas_ustawia_zegar_kontrolera()
        Otworz(False, True)
        Okno.Klawisz_Polacz.PerformClick()
        Okno.Klawisz_Polacz.PerformClick()
        ' Puts a different clock into the controller first, so the check below shows that
        ' Ustaw_czas changed it.
        Ramka(&HAA, {&H20, &H1, &H1, &H12, &H0}, 0)
        Okno.Klawisz_Ustaw_czas.PerformClick()
        ' Answer bytes 5 to 9 as dashed hex, for example 26-11-16-10-30, are compared with the
        ' computer's time as yy-MM-dd-HH-mm. This matches the two-digit encoding seen in
        ' Polacz_wedlug_typu_urzadzenia.
        Assert.Contains(BitConverter.ToString(Ramka(&HAF, {}, 0), 5, 5), Zegar("", "yy-MM-dd-HH-mm"))
        Assert.Contains(Okno.Typ_Urzadzenia.Text, Zegar("DS-200   ", "dd-MM-yyyy   HH:mm"))
    End Sub

    ' The controller holds two events but answers only the first record: it is logged once, and
    ' the events are cleared only if the user says so.
    <Fact>
    Public Sub Czytaj_zdarzenia_bez_odpowiedzi_na_rekord()
        ' Set only when the program sends &HA1.
        Dim Skasowane As Boolean = False
        SaveSetting(My.Application.Info.Title, "Properties", "PortUSB", "/dev/ttyUSB1")
        Podlacz("/dev/ttyUSB1", Function(Ramka)
                                    If Ramka(2) = &HA1 Then Skasowane = True
                                    ' Frames other than &HB1 get the fixed answer, with 16 at byte
                                    ' 3. &HB1 frames are told apart by byte 14, the low byte of
                                    ' their address.
                                    If Ramka(2) <> &HB1 Then Return Odpowiedz(&HEB, &HC6, Ramka(2), 16, 0, &H26, &H11, &H16, &H10, &H30)
                                    ' The record at address 0 carries card 12 34 AB CD and time
                                    ' bytes 26 11 16 10 30, which the log shows as "1234ABCD
                                    ' 2026-11-16  10:30".
                                    If Ramka(14) = 0 Then Return Odpowiedz(&HEB, &HC6, &HB1, &H12, &H34, &HAB, &HCD, &H26, &H11, &H16, &H10, &H30)
                                    ' Address 8 is never answered, so that record stays unread.
                                    If Ramka(14) = 8 Then Return Nothing
                                    Return Odpowiedz(&HEB, &HC6, &HB1)
                                End Function)
        Otworz(False, False)
        Okno.Klawisz_Polacz.PerformClick()
        ' Answering No to the question must keep &HA1 from being sent, as the final assertion
        ' checks.
        Assert.Equal({"Nie zostały odczytane wszystkie rekordy. Czy mimo to skasować dane?"}, Komunikaty(AddressOf Okno.Klawisz_Czytaj_zdarzenia.PerformClick, DialogResult.No))
        Assert.Equal({"1234ABCD  2026-11-16  10:30"}, File.ReadAllLines("C:\Zalvanix\DS30\" & Now.ToString("yyyyMMdd") & ".txt"))
        Assert.False(Skasowane)
    End Sub

    <Fact>
    Public Sub Koniec_zapisuje_porty_i_zamyka()
        Otworz(False, True)
        Okno.Klawisz_Polacz.PerformClick()
        ' The port setting is blanked after connecting, so only Koniec can write "/dev/ttyUSB1"
        ' back.
        SaveSetting(My.Application.Info.Title, "Properties", "PortUSB", "")
        Okno.Klawisz_Koniec.PerformClick()
        Assert.Equal("/dev/ttyUSB1", GetSetting(My.Application.Info.Title, "Properties", "PortUSB", ""))
        Assert.False(Okno.Visible)
    End Sub

End Class
