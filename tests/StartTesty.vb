Imports System.IO

Public Class StartTesty

    <Fact>
    Public Sub Ekran_startowy_pokazuje_rodzaj_i_wersje()
        NowyFolder()
        Dim Okno As New Start
        Okno.Show()
        ' The form's timer is disabled straight after Show, so it does not tick while the labels
        ' are read.
        Okno.Timer_otwieranie_formy.Enabled = False
        Assert.Equal("DS30-USB", Okno.NapisRodzaj.Text)
        Assert.Equal("wersja: 20100910", Okno.NapisWersja.Text)
        Okno.Close()
    End Sub

    ' The licence check refuses: no file, a file of the wrong length, a wrong checksum.
    <Theory>
    <InlineData(Nothing, "proszę skopiować do katalogu C:\Zalvanix\DS30")>
    <InlineData("1234", "niewłaściwa długośc pliku")>
    <InlineData("012345501131896042240604B9C1A0C80000", "dokonano zmian w liczbie kontrolnej")>
    Public Sub Sprawdzenie_licencji_odmawia(ByVal Zawartosc As String, ByVal Komunikat As String)
        NowyFolder()
        ' For the Nothing case no file is written. Otherwise the content is followed by vbCrLf.
        If Zawartosc IsNot Nothing Then File.WriteAllText("C:\Zalvanix\DS30\elarminit.txt", Zawartosc & vbCrLf)
        Dim Okno As New Start
        ' The private check runs through reflection. Each refusal leaves Elarminit at "error" and
        ' puts the reason inside Komunikat_int.
        Wywolaj(Okno, "Zabezpieczenie_elarminit")
        Assert.Equal("error", Pole(Okno, "Elarminit"))
        Assert.Contains(Komunikat, CStr(Pole(Okno, "Komunikat_int")))
        ' The form was never shown, so it is disposed rather than closed.
        Okno.Dispose()
    End Sub

End Class
