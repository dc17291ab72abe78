' Button handlers for the main form. They connect to a controller over USB, set its clock, check
' or write card entries, and switch the staff-record edit frame between locked and editable. The
' handlers share form-level state. The gate fields (TransmBR, AdresBR, TypBR and others) come from
' the gate table row whose Num is 0. Od1A to Od11A hold reply fields filled by the USB routines.
' Autonumer is the selected staff row number, and the value "99999" means that no row is selected.
' The clock is set only while TransmBR is "USB", which the connect, check and write handlers read
' from the gate table.
Partial Public Class Program
    Inherits System.Windows.Forms.Form

    Private Sub Klawisz_Polacz_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Klawisz_Polacz.Click
        On Error Resume Next

        ' Tasma is a three-step progress bar, advanced to 1 and then 2 as the connection proceeds.
        Tasma.Maximum = "3"
        Tasma.Value = "1"

        ' Both sets of request and reply variables are zeroed so that a reply left over from an
        ' earlier exchange cannot pass as a new one.
        Od1 = "0"
        Od2 = "0"
        Od3 = "0"
        Od4 = "0"
        Od5 = "0"
        Od6 = "0"
        Od7 = "0"
        Od8 = "0"
        Od9 = "0"
        Od10 = "0"
        Od11 = "0"
        Od12 = "0"
        Od13 = "0"
        Od14 = "0"
        Od15 = "0"
        Od16 = "0"

        Od1A = "0"
        Od2A = "0"
        Od3A = "0"
        Od4A = "0"
        Od5A = "0"
        Od6A = "0"
        Od7A = "0"
        Od8A = "0"
        Od9A = "0"
        Od10A = "0"
        Od11A = "0"
        Od12A = "0"
        Od13A = "0"
        Od14A = "0"
        Od15A = "0"
        Od16A = "0"

        Ktora = "0"
        ' "XX" marks each gate field as unknown until the database row is read.
        AdresBR = "XX"
        TransmBR = "XX"
        NazwaBR = "XX"
        StatusBR = "XX"
        TypBR = "XX"
        Par_Prz = "0"
        Par_Max = "0"
        Par_Blo = "0"
        Par_Baj = "0"
        Par_Rez = "0"

        ' Repaints the form so the reset state shows before the blocking database and USB work
        ' starts.
        Refresh()

        Ktora = "0"

        Dim conn As ADODB.Connection
        conn = New ADODB.Connection()
        conn.Open(string_bazy)
        Dim rs As ADODB.Recordset
        Dim SQL As String
        ' The pattern LIKE '0%' matches rows whose Num begins with 0.
        SQL = "SELECT * FROM gate WHERE [Num] LIKE '" & Ktora & "%' "
        rs = New ADODB.Recordset()
        rs.ActiveConnection = conn
        rs.Open(SQL, conn, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        ' When no row exists, a default USB row with Num 0 and a blank address is inserted so
        ' later updates find a record; the gate fields then keep their "XX" values.
        If rs.RecordCount = "0" Then
            rs.AddNew()
            rs("Nazwa").Value = "USB"
            rs("Num").Value = "0"
            rs("Transmisja").Value = "USB"
            rs("Adres").Value = " "
            rs.Update()
        Else
            TransmBR = rs("Transmisja").Value
            AdresBR = rs("Adres").Value
            NazwaBR = rs("Nazwa").Value
            StatusBR = rs("Status").Value
            TypBR = rs("Typ").Value
            Par_Prz = rs("Par1").Value
            Par_Max = rs("Par2").Value
            Par_Rez = rs("Par3").Value
            ' The Par columns map out of order: Par3 goes to Par_Rez and Par4 goes to Par_Prg.
            Par_Prg = rs("Par4").Value
            Par_Blo = rs("Par5").Value
            Par_Baj = rs("Par6").Value
        End If
        rs.Close()
        rs = Nothing

        ' Presetting "XX" means a missing reply from the line test matches neither EB nor a type
        ' code below.
        Od1A = "XX"
        Od2A = "XX"
        Test_linii_USB()
        ' Only an EB reply with C0 or C6 goes on. Anything else, C2 (no device) included, triggers
        ' a port search and skips the status update.
        If (Od1A = "EB" And Od2A = "C0") Then
            ' DS-2400
        ElseIf Od1A = "EB" And Od2A = "C6" Then
            ' można czytać
        Else
            Typ_Urzadzenia.Text = ""
            ' After the port search, control jumps past the status update, and the label at the
            ' end is decided by whatever Od2A then holds.
            Przeszukaj_porty_znajdz_kontroler()
            Typ_Urzadzenia.Text = ""
            GoTo Zamknij_polaczenie
        End If

        Tasma.Value = "2"
        If Od1A = "EB" Then
            ' The gate row is reopened to set Status to 1 and store the reply's type code in Typ.
            SQL = "SELECT * FROM gate WHERE [Num] LIKE '" & Ktora & "%' "
            rs = New ADODB.Recordset()
            rs.ActiveConnection = conn
            rs.Open(SQL, conn, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            rs("Status").Value = "1"
            rs("Typ").Value = Od2A
            rs.Update()
            rs.Close()
            rs = Nothing

            If Od2A = "C0" Then
                ' The label joins the type name with Od8A-Od7A-"20"Od6A and Od9A:Od10A; for
                ' example, "05", "03", "24", "14", "30" give "DS-2400   05-03-2024   14:30".
                Typ_Urzadzenia.Text = "DS-2400   " & Od8A & "-" & Od7A & "-20" & Od6A & "   " & Od9A & ":" & Od10A
            ElseIf Od2A = "C6" Then
                Typ_Urzadzenia.Text = "DS-200   " & Od8A & "-" & Od7A & "-20" & Od6A & "   " & Od9A & ":" & Od10A
            Else
                Typ_Urzadzenia.Text = ""
            End If
        Else
            Typ_Urzadzenia.Text = ""
            SQL = "SELECT * FROM gate WHERE [Num] LIKE '" & Ktora & "%' "
            conn = New ADODB.Connection()
            conn.Open(string_bazy)
            rs = New ADODB.Recordset()
            rs.ActiveConnection = conn
            rs.Open(SQL, conn, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            rs("Status").Value = "0"
            rs.Update()
            rs.Close()
            rs = Nothing
        End If

' This label is reached both in normal flow and from the port-search jump; either way it closes
' the connection opened at the start.
Zamknij_polaczenie:
        conn.Close()
        conn = Nothing

        ' TypBR is set again from Od2A alone; for an unknown code the handler exits before the
        ' progress bar is reset or event reading is enabled.
        TypBR = "XX"
        If Od2A = "C0" Then
            TypBR = "C0"
            Typ_Urzadzenia.Text = "DS-2400   " & Od8A & "-" & Od7A & "-20" & Od6A & "   " & Od9A & ":" & Od10A
        ElseIf Od2A = "C6" Then
            TypBR = "C6"
            Typ_Urzadzenia.Text = "DS-200   " & Od8A & "-" & Od7A & "-20" & Od6A & "   " & Od9A & ":" & Od10A
        Else
            Typ_Urzadzenia.Text = ""
            Exit Sub
        End If

        Tasma.Value = 0
        Me.Refresh()
        Sleep(1000)
        ' The label is longer than five characters only when a known type was shown, so event
        ' reading is enabled only after a recognized reply.
        If Len(Typ_Urzadzenia.Text) > 5 Then
            Klawisz_Czytaj_zdarzenia.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' After the clock is written, the line test runs again so the label shows the date and time
    ''' the controller now reports.
    ''' </summary>
    Private Sub Klawisz_Ustaw_czas_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Klawisz_Ustaw_czas.Click
        On Error Resume Next
        Ktora = "0"
        If TransmBR = "USB" Then
            Tasma.Minimum = 0
            Tasma.Maximum = 3
            Tasma.Value = 1
            Ustaw_Czas_USB()
            Tasma.Value = 2
            Sleep(300)
            Tasma.Value = 3
            Test_linii_USB()
            Tasma.Value = 0
        End If

        ' If TransmBR is not "USB", these checks use the reply fields left by the last exchange.
        If Od1A = "EB" Then
            If Od2A = "C0" Then
                Typ_Urzadzenia.Text = "DS-2400   " & Od8A & "-" & Od7A & "-20" & Od6A & "   " & Od9A & ":" & Od10A
            ElseIf Od2A = "C6" Then
                Typ_Urzadzenia.Text = "DS-200   " & Od8A & "-" & Od7A & "-20" & Od6A & "   " & Od9A & ":" & Od10A
            Else
                Typ_Urzadzenia.Text = ""
            End If
        Else
            Typ_Urzadzenia.Text = ""
        End If
        Tasma.Value = 0
    End Sub

    Private Sub Klawisz_Koniec_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Klawisz_Koniec.Click
        On Error Resume Next
        ' Saves the chosen port and the USB port under the application's "Properties" settings
        ' section before closing.
        SaveSetting(My.Application.Info.Title, "Properties", "Port", cboPort.Text)
        SaveSetting(My.Application.Info.Title, "Properties", "PortUSB", PortUSB)
        Close()
    End Sub

    Private Sub Klawisz_Nowa_pozycja_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Klawisz_Nowa_pozycja.Click
        On Error Resume Next
        ' The grid and button frame are locked while a new entry is edited, and the grid's
        ' selection colour is set to white.
        TabelaZa.Enabled = False
        ' Jaka_czynnosc records which mode the edit frame is in.
        Jaka_czynnosc = "nowa"
        Czyszczenie_ramki_edycja()
        TabelaZa.RowsDefaultCellStyle.SelectionBackColor = Color.White
        Ramka_edycja.BackColor = Color.LightGreen
        edycjaNazwisko.ReadOnly = False
        edycjaKarta.ReadOnly = False
        Klawisz_Zrezygnuj.Enabled = True
        Klawisz_Zapisz.Enabled = True
        Fr_klawisze.Enabled = False
    End Sub

    Private Sub Klawisz_Sprawdz_karte_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Klawisz_Sprawdz_karte.Click
        On Error Resume Next
        ' Autonumer must be a staff row number from 1 to 4000; the sentinel "99999" fails this
        ' test.
        If Autonumer > 0 And Autonumer <= 4000 Then
            ' ok
        Else
            MsgBox("Proszę wskazać osobę", MsgBoxStyle.Critical, "Zalvanix")
            Exit Sub
        End If

        Ktora = "0"
        Dim conn As ADODB.Connection
        Dim rs As ADODB.Recordset
        Dim SQL As String
        ' Unlike the connect handler, this query matches Num exactly; if there is not exactly one
        ' row, the gate fields keep their earlier values.
        SQL = "SELECT * FROM gate WHERE [Num] LIKE '" & Ktora & "'"
        conn = New ADODB.Connection()
        conn.Open(string_bazy)
        rs = New ADODB.Recordset()
        rs.ActiveConnection = conn
        rs.Open(SQL, conn, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount = 1 Then
            TypBR = rs("Typ").Value
            TransmBR = rs("Transmisja").Value
            AdresBR = rs("Adres").Value
        Else
            Ktora = "0"
        End If
        rs.Close()
        conn.Close()

        Uprawnienia = "7F0024FF"
        Karta = edycjaKarta.Text
        ' The controller slot is Autonumer-1 split into a low byte and a high part; for example,
        ' 300 gives 299, so AdrLO is 43 and AdrHI is 1.
        AdrLO = ((Autonumer - 1) Mod 256)   ' zaokr w doł
        AdrHI = (Autonumer - 1) \ 256   ' zaokr w doł
        If TransmBR = "USB" Then Co_na_adresie_USB()
        Tasma.Value = 0

        ' The card from the edit field is shown next to the four reply fields Od4A to Od7A, joined
        ' together.
        MsgBox("Komputer  - Karta: " & Karta & vbCrLf & "Kontroler   - Karta: " & Od4A & Od5A & Od6A & Od7A)
        ' Resetting to the sentinel means the next check needs a person to be chosen again.
        Autonumer = "99999"
    End Sub

    Private Sub Klawisz_Wpisz_karty_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Klawisz_Wpisz_karty.Click
        On Error Resume Next

        ' Each pass runs DoEvents and then checks Koniec, so setting it to "tak" from another
        ' event stops the run, closes the connection and shows no summary.
        Koniec = "nie"

        Dim rs As ADODB.Recordset
        Dim SQL As String
        Ktora = "0"
        SQL = "SELECT * FROM gate WHERE [Num] LIKE '" & Ktora & "'"
        Dim conn As ADODB.Connection = New ADODB.Connection()
        conn.Open(string_bazy)
        rs = New ADODB.Recordset()
        rs.ActiveConnection = conn
        rs.Open(SQL, conn, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount = 1 Then
            TypBR = rs("Typ").Value
            TransmBR = rs("Transmisja").Value
            AdresBR = rs("Adres").Value
            StatusBR = rs("Status").Value
        End If
        rs.Close()

        ' Rows in zaloga are walked by Lp from 1 upward until a number has no row.
        Autonumer = "1"

        Dim Wpisano_poprawnie As String
        Wpisano_poprawnie = "tak"

        Uprawnienia = "7F0024FF"

        Do
            Application.DoEvents()
            If Koniec = "tak" Then conn.Close() : Exit Sub

            SQL = "SELECT * FROM zaloga WHERE [Lp] LIKE '" & Autonumer & "'"
            ' Err is cleared so that the check after the query reflects only this pass; On Error
            ' Resume Next would otherwise carry an older error forward.
            Err.Clear()
            Dim rs2 As ADODB.Recordset
            rs2 = New ADODB.Recordset()
            rs2.ActiveConnection = conn
            rs2.Open(SQL, conn, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rs2.RecordCount = 1 Then
                Karta = rs2("NumKarty").Value
                Uprawnienia = "7F0024FF"
                ' Since Ktora is "0", the permissions are stored in column L0 of the staff row.
                rs2("L" & Ktora).Value = Uprawnienia
                rs2.Update()
            Else
                Autonumer = "99999"
            End If
            rs2.Close()
            ' A failed query would fall into the found branch above, so it ends the run as failed.
            If Err.Number <> 0 Then Autonumer = "99999" : Wpisano_poprawnie = "nie"

            If Autonumer <> "99999" Then
                AdrLO = ((Autonumer - 1) Mod 256)   ' zaokr w doł
                AdrHI = (Autonumer - 1) \ 256 ' zaokr w doł
                If TransmBR = "USB" Then Wpisz_na_adresie_USB()
                ' The controller answers with the card and permissions it stored.
                If Od4A + Od5A + Od6A + Od7A <> Karta Or Od8A + Od9A + Od10A + Od11A <> Uprawnienia Then Wpisano_poprawnie = "nie"
                ' A mismatch does not stop the loop, so the remaining rows are still written and
                ' the failure shows only in the final message.
                Autonumer = Autonumer + 1
            Else
                Exit Do
            End If
        Loop

        conn.Close()

        If Wpisano_poprawnie = "nie" Then
            MsgBox("Błąd wpisywania - proszę sprawdzić czy urządzenie jest podłączone", MsgBoxStyle.Critical, "Zalvanix")
        Else
            MsgBox("Karty zostały wpisane", MsgBoxStyle.Information, "Zalvanix")
        End If

        ' Autonumer goes back to the sentinel so no staff row stays selected after the bulk write.
        Autonumer = "99999"

    End Sub

    Private Sub Klawisz_Edycja_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Klawisz_Edycja.Click
        On Error Resume Next

        ' An empty edycjaKod means no person is selected; unlike a new entry, the frame is not
        ' cleared, so the selected record stays editable.
        If Len(edycjaKod.Text) < 1 Then
            MsgBox("Proszę wskazać osobę", MsgBoxStyle.Critical, "Zalvanix")
            Exit Sub
        End If

        TabelaZa.Enabled = False
        Jaka_czynnosc = "edycja"
        Ramka_edycja.BackColor = Color.LightGreen
        edycjaNazwisko.ReadOnly = False
        edycjaKarta.ReadOnly = False
        Klawisz_Zrezygnuj.Enabled = True
        Klawisz_Zapisz.Enabled = True
        TabelaZa.Enabled = False
        Fr_klawisze.Enabled = False
    End Sub

    Private Sub Klawisz_Zrezygnuj_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Klawisz_Zrezygnuj.Click
        On Error Resume Next
        TabelaZa.Enabled = True
        Ramka_edycja.BackColor = SystemColors.Control
        edycjaNazwisko.ReadOnly = True
        edycjaKarta.ReadOnly = True
        Klawisz_Zrezygnuj.Enabled = False
        Klawisz_Zapisz.Enabled = False
        TabelaZa.Enabled = True
        Fr_klawisze.Enabled = True
        ' Cancelling clears the frame and reloads the grid through Wpisywanie_tabeli_zaloga,
        ' discarding any unsaved edits.
        Czyszczenie_ramki_edycja()

        Wpisywanie_tabeli_zaloga()
        Autonumer = "99999"
    End Sub

End Class
