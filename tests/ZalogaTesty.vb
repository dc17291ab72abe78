Imports System.Windows.Forms

' The staff list jobs of the Program form, over the database Start copies from Wz.mdb.
Public Class ZalogaTesty
    Implements IDisposable

    Private ReadOnly Okno As Program

    Public Sub New()
        ' Nowak gets Lp 1 and Kowalski gets Lp 2; the assertions below rely on these numbers.
        NowyFolder()
        DodajOsobe("Nowak", "0000AAAA")
        DodajOsobe("Kowalski", "1234ABCD")
        Okno = My.Forms.Program
        Okno.Show()
    End Sub

    ''' <summary>
    ''' The default instance is cleared so the next test builds a new form on its fresh database.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Okno.Close()
        My.Forms.Program = Nothing
    End Sub

    Private Function Tabela() As List(Of String)
        ' Columns 0 to 2 joined by spaces, for example "1 Nowak 0000AAAA".
        Return Okno.TabelaZa.Rows.Cast(Of DataGridViewRow).Select(Function(w) CStr(w.Cells(0).Value & " " & w.Cells(1).Value & " " & w.Cells(2).Value)).ToList()
    End Function

    ''' <summary>
    ''' Setting CurrentCell does not run the click handler, so TabelaZa_Click is invoked through
    ''' reflection, as a mouse click on the row would run it.
    ''' </summary>
    Private Sub Wskaz(ByVal Wiersz As Integer)
        Okno.TabelaZa.CurrentCell = Okno.TabelaZa.Rows(Wiersz).Cells(0)
        Wywolaj(Okno, "TabelaZa_Click")
    End Sub

    Private Function Zapisz(ByVal Nazwisko As String, ByVal Karta As String) As List(Of String)
        Okno.edycjaNazwisko.Text = Nazwisko
        Okno.edycjaKarta.Text = Karta
        ' Returns the texts of every message box the save shows, answered as Komunikaty answers
        ' them.
        Return Komunikaty(AddressOf Okno.Klawisz_Zapisz.PerformClick)
    End Function

    <Fact>
    Public Sub Otwarcie_wypelnia_tabele_wedlug_Lp()
        Assert.Equal({"1 Nowak 0000AAAA", "2 Kowalski 1234ABCD"}, Tabela())
    End Sub

    <Fact>
    Public Sub Klikniecie_wiersza_wypelnia_rubryki()
        Wskaz(1)
        Assert.Equal("Kowalski", Okno.edycjaNazwisko.Text)
        Assert.Equal("1234ABCD", Okno.edycjaKarta.Text)
        ' The Kod field shows Lp, so "2" for row index 1.
        Assert.Equal("2", Okno.edycjaKod.Text)
    End Sub

    <Fact>
    Public Sub Nowa_pozycja_zapisuje_osobe_z_karta_wielkimi_literami()
        Okno.Klawisz_Nowa_pozycja.PerformClick()
        ' With no controller, saving still stores the row as Lp 3 with the card upper-cased. It
        ' only warns that the device is not connected.
        Assert.Equal({"Urządzenie nie jest połączone z komputerem"}, Zapisz("Wiśniewska", "00ab12cd"))
        Assert.Equal("3 Wiśniewska 00AB12CD", Tabela()(2))
    End Sub

    <Fact>
    Public Sub Nowa_pozycja_karta_innej_dlugosci_to_FFFFFFFF()
        Okno.Klawisz_Nowa_pozycja.PerformClick()
        Zapisz("Zieliński", "12")
        ' A card that is not eight characters long, here two, is stored as FFFFFFFF.
        Assert.Equal("3 Zieliński FFFFFFFF", Tabela()(2))
    End Sub

    <Theory>
    <InlineData("0000XYZ1", "Dopuszczalne znaki 0,1,2,3,4,5,6,7,8,9,A,B,C,D,E,F")>
    <InlineData("1234abcd", "W wykazie jest już karta o takim numerze, posiada ją Kowalski")>
    Public Sub Nowa_pozycja_odrzuca_karte(ByVal Karta As String, ByVal Komunikat As String)
        Okno.Klawisz_Nowa_pozycja.PerformClick()
        Assert.Equal({Komunikat}, Zapisz("Wiśniewska", Karta))
        ' Neither refusal adds a row; the count stays at the two from the constructor. The
        ' duplicate is found despite the lower-case 1234abcd.
        Assert.Equal(2, Zapytaj("SELECT * FROM zaloga").Count)
    End Sub

    <Fact>
    Public Sub Edycja_zmienia_wskazana_osobe()
        Wskaz(0)
        Okno.Klawisz_Edycja.PerformClick()
        Zapisz("Nowak-Kowalska", "0000BBBB")
        ' The edited person keeps Lp 1 and their place in the list.
        Assert.Equal({"1 Nowak-Kowalska 0000BBBB", "2 Kowalski 1234ABCD"}, Tabela())
    End Sub

    <Fact>
    Public Sub Edycja_bez_bazy_nie_konczy_edycji()
        Wskaz(0)
        Okno.Klawisz_Edycja.PerformClick()
        ' The database goes away after Edycja was clicked, so only the save fails, and Zapisz
        ' stays enabled.
        IO.File.Delete(Baza)
        Assert.Equal({"Dane nie zostały zapisane"}, Zapisz("Nowak-Kowalska", "0000BBBB"))
        Assert.True(Okno.Klawisz_Zapisz.Enabled)
    End Sub

    <Fact>
    Public Sub Edycja_bez_wskazania_osoby()
        Assert.Equal({"Proszę wskazać osobę"}, Komunikaty(AddressOf Okno.Klawisz_Edycja.PerformClick))
        ' Without a pointed row, Edycja refuses and does not enable Zapisz.
        Assert.False(Okno.Klawisz_Zapisz.Enabled)
    End Sub

    <Fact>
    Public Sub Zrezygnuj_porzuca_zmiany()
        Wskaz(0)
        Okno.Klawisz_Edycja.PerformClick()
        Okno.edycjaNazwisko.Text = "Inna"
        ' Both the field and the grid cell are changed. After Zrezygnuj the field is empty and the
        ' grid shows the stored values again.
        Okno.TabelaZa.Rows(0).Cells(1).Value = "Inna"
        Okno.Klawisz_Zrezygnuj.PerformClick()
        Assert.Equal("", Okno.edycjaNazwisko.Text)
        Assert.Equal({"1 Nowak 0000AAAA", "2 Kowalski 1234ABCD"}, Tabela())
    End Sub

End Class
