' Keeps a card-holder table (name plus an eight-character hexadecimal card number) in the database
' at string_bazy through ADODB, and exchanges fixed 16-byte frames with a device over SerialPort1.
' The save handler normalises the card number, rejects a number that another record already holds,
' then inserts or updates depending on Jaka_czynnosc, and afterwards pushes the card to the device
' and reloads TabelaZa. The save handler, the update and the duplicate check share the form-level
' Autonumer and Karta. The two serial routines build the frame in S1..S16, wait a few seconds for
' a reply that starts with EB, and leave it in Od1..Od16.
Imports ADODB
Partial Public Class Program
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' The save ends by resetting Jaka_czynnosc to empty and Autonumer to "99999". A new record
    ''' therefore needs Jaka_czynnosc set to "nowa" before this runs, and an edit needs Autonumer
    ''' set to that record's Lp.
    ''' </summary>
    Private Sub Klawisz_Zapisz_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Klawisz_Zapisz.Click
        ' Every failing step, such as opening the database, is skipped and execution continues
        ' with the next line; a failed save is reported below.
        On Error Resume Next
        If TabelaZa.Enabled = False Then TabelaZa.Enabled = True
        Dim Rob1 As String
        Dim A As Integer
        '-----------------------------------------------------
        Karta = edycjaKarta.Text
        ' Only an eight-character entry is validated. Lowercase a–f are uppercased in place, and
        ' any other character aborts the save with a message.
        Select Case Len(Karta)
            Case 8
                For A = 1 To 8
                    Rob1 = Mid(Karta, A, 1)
                    Select Case Rob1
                        'DOPUSZCZALNE ZNAKI

                        Case "0", "1", "2", "3", "4", "5", "6", "7", "8", "9", "A", "B", "C", "D", "E", "F"
                        Case "a"
                            ' Rebuilds the string around position A with the uppercase letter. For
                            ' "1a2b3c4d" at A = 2 this gives "1" & "A" & "2b3c4d", and the later
                            ' passes turn it into "1A2B3C4D". Position 1 has no left part, so the
                            ' Else branch just prefixes the letter.
                            If A > 1 Then Karta = Mid(Karta, 1, A - 1) & "A" & Mid(Karta, A + 1, 8 - A) Else Karta = "A" & Mid(Karta, A + 1, 8 - A)
                        Case "b"
                            If A > 1 Then Karta = Mid(Karta, 1, A - 1) & "B" & Mid(Karta, A + 1, 8 - A) Else Karta = "B" & Mid(Karta, A + 1, 8 - A)
                        Case "c"
                            If A > 1 Then Karta = Mid(Karta, 1, A - 1) & "C" & Mid(Karta, A + 1, 8 - A) Else Karta = "C" & Mid(Karta, A + 1, 8 - A)
                        Case "d"
                            If A > 1 Then Karta = Mid(Karta, 1, A - 1) & "D" & Mid(Karta, A + 1, 8 - A) Else Karta = "D" & Mid(Karta, A + 1, 8 - A)
                        Case "e"
                            If A > 1 Then Karta = Mid(Karta, 1, A - 1) & "E" & Mid(Karta, A + 1, 8 - A) Else Karta = "E" & Mid(Karta, A + 1, 8 - A)
                        Case "f"
                            If A > 1 Then Karta = Mid(Karta, 1, A - 1) & "F" & Mid(Karta, A + 1, 8 - A) Else Karta = "F" & Mid(Karta, A + 1, 8 - A)

                        Case Else
                            MsgBox("Dopuszczalne znaki 0,1,2,3,4,5,6,7,8,9,A,B,C,D,E,F", MsgBoxStyle.Critical, "Zalvanix")
                            Exit Sub
                    End Select

                Next
                edycjaKarta.Text = Karta
            Case Else
                ' Any other length, including an empty field, becomes "FFFFFFFF". That value skips
                ' the duplicate check below and is saved as it stands, so several records can hold
                ' it.
                edycjaKarta.Text = "FFFFFFFF"
                edycjaKarta.Refresh()

        End Select
        '--------------------------------------------------------------------------------------------------------
        If edycjaKarta.Text = "FFFFFFFF" Then

        Else

            Dim conn As Connection
            Dim rst As Recordset
            Dim recordsource, Posiadacz_karty As String
            Posiadacz_karty = "nie"
            ' Single quotes are doubled so the value stays inside the SQL literal. The validated
            ' number holds only hex digits, so the LIKE pattern has no wildcards and matches that
            ' exact number.
            recordsource = "SELECT * FROM zaloga WHERE [NumKarty] LIKE '" & Replace(edycjaKarta.Text, "'", "''") & "'"
            conn = New Connection
            conn.Open(string_bazy)
            rst = New Recordset
            rst.ActiveConnection = conn
            rst.Open(recordsource, conn, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            ' Only the first matching row is examined. A match whose Lp equals Autonumer is the
            ' record being edited, so it is not counted as a conflict.
            If rst.RecordCount > 0 Then
                If rst.Fields("Lp").Value <> Autonumer Then
                    Posiadacz_karty = rst.Fields("Nazwisko").Value
                End If
            End If
            rst.Close()
            conn.Close()
            If Posiadacz_karty = "nie" Then

            Else

                MsgBox("W wykazie jest już karta o takim numerze, posiada ją " & Posiadacz_karty, MsgBoxStyle.Critical, "Zalvanix")
                Exit Sub
            End If


        End If
        '--------------------------------------------------------------------------------------------------------
        Err.Clear()
        ' Err was cleared just above, so the check after this block reports only failures of the
        ' insert or update itself.
        If Jaka_czynnosc = "nowa" Then
            Dim conn As Connection
            Dim rst As Recordset
            Dim recordsource As String
            ' Ordering by Lp is what lets MoveLast after the insert be used to read back the Lp
            ' value stored in Autonumer.
            recordsource = "SELECT * FROM zaloga ORDER BY Lp"
            conn = New Connection
            conn.Open(string_bazy)
            rst = New Recordset
            rst.ActiveConnection = conn
            rst.Open(recordsource, conn, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            rst.AddNew()
            rst.Fields("Nazwisko").Value = edycjaNazwisko.Text
            rst.Fields("NumKarty").Value = edycjaKarta.Text
            rst.Update()
            rst.MoveLast()
            Autonumer = rst.Fields("Lp").Value
            Karta = rst.Fields("NumKarty").Value
            rst.Close()
            conn.Close()

        Else
            Dim conn As Connection
            Dim rst As Recordset
            Dim recordsource As String
            ' Selects the record being edited by its Lp, with Autonumer compared as text. Update
            ' then changes only the current row, which is the first match.
            recordsource = "SELECT * FROM zaloga WHERE [Lp] LIKE '" & Replace(Autonumer, "'", "''") & "' ORDER BY Lp"
            conn = New Connection
            conn.Open(string_bazy)
            rst = New Recordset
            rst.ActiveConnection = conn
            rst.Open(recordsource, conn, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            rst.Fields("Nazwisko").Value = edycjaNazwisko.Text
            rst.Fields("NumKarty").Value = edycjaKarta.Text
            rst.Update()
            rst.Close()
            conn.Close()

        End If
        ' A save that failed leaves the form in edit mode, so it can be tried again or cancelled.
        If Err.Number <> 0 Then MsgBox("Dane nie zostały zapisane", MsgBoxStyle.Critical, "Zalvanix") : Exit Sub
        ' From here the form returns to read-only viewing. Edit is enabled again, while Save and
        ' Cancel are disabled.
        Karta = edycjaKarta.Text
        Klawisz_Edycja.Enabled = True

        edycjaKod.Visible = True
        Ramka_edycja.BackColor = System.Drawing.SystemColors.Control
        edycjaNazwisko.ReadOnly = True
        edycjaKarta.ReadOnly = True
        Klawisz_Zrezygnuj.Enabled = False
        Klawisz_Zapisz.Enabled = False
        TabelaZa.Enabled = True
        Fr_klawisze.Enabled = True
        '-----------------------------------------------------
        If Len(Typ_Urzadzenia.Text) < 10 Then MsgBox("Urządzenie nie jest połączone z komputerem", MsgBoxStyle.Information, "Zalvanix") : GoTo UST
        Wpisz_karte_do_urzadzenia()
UST:
        Czyszczenie_ramki_edycja()
        ' The grid is emptied and refilled from the database so that it shows the saved row.
        TabelaZa.Rows.Clear()
        TabelaZa.Refresh()
        Wpisywanie_tabeli_zaloga()

        TabelaZa.RowsDefaultCellStyle.SelectionBackColor = Color.White

        ' These resets make the next save an update by default. The next duplicate check then
        ' compares against "99999" until a record is selected.
        Jaka_czynnosc = ""
        Autonumer = "99999"
    End Sub


    Private Sub Klawisz_Czytaj_zdarzenia_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Klawisz_Czytaj_zdarzenia.Click
        Czytaj_wybrana()
    End Sub

    ''' <summary>
    ''' Fills the card field from the USB reader. A result shorter than eight characters, or
    ''' "00000000", is treated as no card and leaves the field empty.
    ''' </summary>
    Private Sub Klawisz_Czytaj_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Klawisz_Czytaj.Click
        On Error Resume Next
        edycjaKarta.Text = ""
        edycjaKarta.Refresh()
        '--------------------------------------------------------------------------------------------
        KartaX = 0
        Czytnik_kart_USB_odczyt_karty()
        If Len(KartaX) < 8 Or KartaX = "00000000" Then KartaX = ""
        '--------------------------------------------------------------------------------------------
        Tasma.Value = 0
        If Len(KartaX) = 8 Then
            edycjaKarta.Text = KartaX
            edycjaKarta.Refresh()
        Else
            edycjaKarta.Text = ""
            edycjaKarta.Refresh()
        End If
    End Sub

    Private Sub Ustaw_Czas_USB()
        On Error Resume Next
        Od1 = "0" : Od2 = "0" : Od3 = "0" : Od1A = "0" : Od2A = "0" : Od3A = "0"
        ' Ustal_date_dla_zegara runs first because S5..S9 take the clock values it sets. Only
        ' Od1..Od3 are reset, so Od4..Od16 keep earlier values if no reply arrives.
        Ustal_date_dla_zegara()
        '------------------------------------------------------------------------------------------
        S1 = &HEB
        S2 = &HBB
        S3 = &HAA
        ' S4 carries Ktora. S10..S15 carry the Par_ values, with S13 fixed at 0.
        S4 = Ktora
        S5 = Rok_zegara
        S6 = Mies_zegara
        S7 = Dzien_zegara
        S8 = Godz_zegara
        S9 = Min_zegara
        S10 = Par_Prz
        S11 = Par_Max
        S12 = Par_Rez
        S13 = 0
        S14 = Par_Blo
        S15 = Par_Baj
        ' The last byte is the sum of the first fifteen modulo 256. For example, a sum of 700
        ' gives 700 - 512 = 188.
        S16 = (S1 + S2 + S3 + S4 + S5 + S6 + S7 + S8 + S9 + S10 + S11 + S12 + S13 + S14 + S15) Mod 256
        '------------------------------------------------------------------------------------------
        SerialPort1.PortName = PortUSB
        SerialPort1.Open()
        ' Each value is turned into a character with Chr, and the resulting string is encoded with
        ' Encoding.Default to produce the bytes written to the port.
        Dim b As Byte()
        'konwersja z text'u na value
        b = System.Text.Encoding.Default.GetBytes(Chr(S1) & Chr(S2) & Chr(S3) & Chr(S4) & Chr(S5) & Chr(S6) & Chr(S7) & Chr(S8) & Chr(S9) & Chr(S10) & Chr(S11) & Chr(S12) & Chr(S13) & Chr(S14) & Chr(S15) & Chr(S16))
        'przeslanie wartosci 
        SerialPort1.Write(b, 0, b.Length)
        ' Timer counts seconds since midnight, so the loop condition is a seconds-based timeout;
        ' when Timer starts again from 0 at midnight, the start moves back a day with it.
        CzasStart = Timer
        ' Waits up to five seconds for a reply, polling without sleeping.
        Do While CzasStart + 5 > Timer
            If Timer < CzasStart - 1 Then CzasStart = CzasStart - 86400
            ' Nothing is read until a full 16-byte reply is buffered. A first byte other than EB
            ' is discarded and the loop tries again, so stray bytes ahead of a reply are skipped.
            If SerialPort1.BytesToRead >= 16 Then
                Od1 = SerialPort1.ReadByte
                If Dec_Hex(Od1) = "EB" Then
                    Od2 = SerialPort1.ReadByte
                    Od3 = SerialPort1.ReadByte
                    Od4 = SerialPort1.ReadByte
                    Od5 = SerialPort1.ReadByte
                    Od6 = SerialPort1.ReadByte
                    Od7 = SerialPort1.ReadByte
                    Od8 = SerialPort1.ReadByte
                    Od9 = SerialPort1.ReadByte
                    Od10 = SerialPort1.ReadByte
                    Od11 = SerialPort1.ReadByte
                    Od12 = SerialPort1.ReadByte
                    Od13 = SerialPort1.ReadByte
                    Od14 = SerialPort1.ReadByte
                    Od15 = SerialPort1.ReadByte
                    Od16 = SerialPort1.ReadByte
                    Exit Do
                End If
            End If
        Loop
        ' The port is closed whether or not a reply came. This routine only stores the reply in
        ' Od1..Od16 and does not check it.
        SerialPort1.Close()
    End Sub

    ''' <summary>
    ''' Sends a frame built the same way as the clock frame, but with AF as the third byte and all
    ''' data bytes zero. It waits three seconds for the reply and leaves that reply as numbers and
    ''' hex text.
    ''' </summary>
    Private Sub Test_linii_USB()
        On Error Resume Next

        Od1 = "0" : Od2 = "0" : Od3 = "0" : Od4 = "0" : Od1A = "0" : Od2A = "0" : Od3A = "0" : Od4A = "0"
        '------------------------------------------------------------------------------------------
        S1 = &HEB
        S2 = &HBB
        S3 = &HAF
        S4 = Ktora
        S5 = 0
        S6 = 0
        S7 = 0
        S8 = 0
        S9 = 0
        S10 = 0
        S11 = 0
        S12 = 0
        S13 = 0
        S14 = 0
        S15 = 0
        S16 = (S1 + S2 + S3 + S4 + S5 + S6 + S7 + S8 + S9 + S10 + S11 + S12 + S13 + S14 + S15) Mod 256
        '------------------------------------------------------------------------------------------
        SerialPort1.PortName = PortUSB
        ' Reads the name back from the port so that PortUSB holds the value SerialPort1 actually
        ' accepted.
        PortUSB = SerialPort1.PortName
        SerialPort1.Open()
        Dim b As Byte()
        'konwersja z text'u na value
        b = System.Text.Encoding.Default.GetBytes(Chr(S1) & Chr(S2) & Chr(S3) & Chr(S4) & Chr(S5) & Chr(S6) & Chr(S7) & Chr(S8) & Chr(S9) & Chr(S10) & Chr(S11) & Chr(S12) & Chr(S13) & Chr(S14) & Chr(S15) & Chr(S16))
        'przeslanie wartosci 
        SerialPort1.Write(b, 0, b.Length)
        '------------------------------------------------------------------------------------------
        CzasStart = Timer
        Do While CzasStart + 3 > Timer
            If Timer < CzasStart - 1 Then CzasStart = CzasStart - 86400
            If SerialPort1.BytesToRead >= 16 Then
                Od1 = SerialPort1.ReadByte
                If Dec_Hex(Od1) = "EB" Then
                    Od2 = SerialPort1.ReadByte
                    Od3 = SerialPort1.ReadByte
                    Od4 = SerialPort1.ReadByte
                    Od5 = SerialPort1.ReadByte
                    Od6 = SerialPort1.ReadByte
                    Od7 = SerialPort1.ReadByte
                    Od8 = SerialPort1.ReadByte
                    Od9 = SerialPort1.ReadByte
                    Od10 = SerialPort1.ReadByte
                    Od11 = SerialPort1.ReadByte
                    Od12 = SerialPort1.ReadByte
                    Od13 = SerialPort1.ReadByte
                    Od14 = SerialPort1.ReadByte
                    Od15 = SerialPort1.ReadByte
                    Od16 = SerialPort1.ReadByte
                    ' Applies the same modulo-256 sum to the reply's first fifteen bytes, leaving
                    ' CRC available for comparison with Od16.
                    CRC = (Od1 + Od2 + Od3 + Od4 + Od5 + Od6 + Od7 + Od8 + Od9 + Od10 + Od11 + Od12 + Od13 + Od14 + Od15) Mod 256
                    Exit Do
                End If
            End If
        Loop
        SerialPort1.Close()

        ' Each reply byte is stored again as hex text through Dec_Hex. Without a reply, Od1..Od4
        ' show their reset values and Od5..Od16 show whatever an earlier exchange left.
        Od1A = Dec_Hex(Od1)
        Od2A = Dec_Hex(Od2)
        Od3A = Dec_Hex(Od3)
        Od4A = Dec_Hex(Od4)
        Od5A = Dec_Hex(Od5)
        Od6A = Dec_Hex(Od6)
        Od7A = Dec_Hex(Od7)
        Od8A = Dec_Hex(Od8)
        Od9A = Dec_Hex(Od9)
        Od10A = Dec_Hex(Od10)
        Od11A = Dec_Hex(Od11)
        Od12A = Dec_Hex(Od12)
        Od13A = Dec_Hex(Od13)
        Od14A = Dec_Hex(Od14)
        Od15A = Dec_Hex(Od15)
        Od16A = Dec_Hex(Od16)


    End Sub

End Class
