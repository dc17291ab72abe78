' Keeps the crew table (zaloga) and the device table (gate) in step with a card device reached
' over ADODB and a serial port. Each database routine opens its own connection from string_bazy
' and copies results into form-level fields such as TypBR, TransmBR, AdresBR and the Par_ values,
' which the USB routines then use. Autonumer selects the crew record, so it must be set before the
' write and load routines run. The two CRC routines run the same 16-bit register over sixteen
' bytes and leave the result in CRC_H and CRC_L. All routines except the timer handler run under
' On Error Resume Next, so failures are skipped rather than raised.
Imports ADODB
Partial Public Class Program
    Inherits System.Windows.Forms.Form



    ''' <summary>
    ''' Writes the fixed permission string into slot L0 of the selected crew record and reads device
    ''' 0's settings from gate. It then derives the record's two-byte device address and sends the
    ''' card over USB. Success is judged by comparing reply fields with the card and permission
    ''' strings.
    ''' </summary>
    Private Sub Wpisz_karte_do_urzadzenia()
        ' With Resume Next, a failing step is skipped. A failed database open or a missing record
        ' stops the write with the failure message; otherwise the final check below decides.
        On Error Resume Next

        ' Only crew numbers 1 to 32000 pass; 0 or a negative value means no person is selected.
        If Autonumer > 0 And Autonumer <= 32000 Then
        Else
            MsgBox("Proszę wskazać osobę", MsgBoxStyle.Critical, "Zalvanix")
            Exit Sub
        End If

        ' Ktora picks both the zaloga column (L0) and the gate row (Num 0), so this write targets
        ' device 0.
        Ktora = "0"
        Uprawnienia = "7F0024FF"
        Karta = edycjaKarta.Text
        ' A card number that is not exactly eight characters, including an empty box, is sent as
        ' FFFFFFFF instead.
        If Len(Karta) = 8 Then
        Else
            Karta = "FFFFFFFF"
        End If
        If Len(Uprawnienia) = 8 Then
        Else
            Uprawnienia = "7F0024FF"
        End If
        Dim cn As Connection
        Dim rs As Recordset
        Dim sql As String

        Dim str As String

        ' edycja tabeli zaloga

        str = "SELECT * FROM zaloga WHERE [Lp] LIKE '" + Replace(Autonumer, "'", "''") + "' ORDER BY Lp"

        Err.Clear()
        cn = New Connection
        cn.Open(string_bazy)

        rs = New Recordset
        rs.ActiveConnection = cn
        rs.Open(str, cn, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        ' The column name is built from Ktora, so with Ktora 0 this sets field L0 of the matched
        ' record.
        rs.Fields("L" & Ktora).Value = Uprawnienia
        rs.Update()
        rs.Close()


        ' LIKE without wildcards matches Num equal to Ktora only.
        sql = "SELECT * FROM gate WHERE [Num] LIKE '" & Ktora & "'"
        rs = New Recordset
        rs.ActiveConnection = cn
        rs.Open(sql, cn, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TypBR = rs.Fields("Typ").Value
        TransmBR = rs.Fields("Transmisja").Value
        AdresBR = rs.Fields("Adres").Value
        rs.Close()
        cn.Close()
        If Err.Number <> 0 Then MsgBox("Karta nie została wpisana do urządzenia", MsgBoxStyle.Critical, "Zalvanix") : Exit Sub

        ' Every branch splits the zero-based record index into a low and a high byte; only the
        ' listed B types add 64 to the high byte. For Autonumer 300 the index is 299, so AdrLO is
        ' 43 and AdrHI is 65 for a B type, or 1 otherwise.
        If TypBR = "B1" Then
            AdrLO = (Autonumer - 1) Mod 256
            AdrHI = (Autonumer - 1) \ 256 + 64
        ElseIf TypBR = "B3" Then
            AdrLO = (Autonumer - 1) Mod 256
            AdrHI = (Autonumer - 1) \ 256 + 64
        ElseIf TypBR = "B4" Then
            AdrLO = (Autonumer - 1) Mod 256
            AdrHI = (Autonumer - 1) \ 256 + 64
        ElseIf TypBR = "B5" Then
            AdrLO = (Autonumer - 1) Mod 256
            AdrHI = (Autonumer - 1) \ 256 + 64
        ElseIf TypBR = "B6" Then
            AdrLO = (Autonumer - 1) Mod 256
            AdrHI = (Autonumer - 1) \ 256 + 64
        Else
            AdrLO = (Autonumer - 1) Mod 256
            AdrHI = (Autonumer - 1) \ 256
        End If

        ' Only a USB device is written; for any other transmission the check below compares
        ' whatever reply fields are left from earlier.
        If TransmBR = "USB" Then
            Wpisz_na_adresie_USB()
        End If
        Tasma.Value = 0
        ' Success needs Od4A to Od7A to join into the card string and Od8A to Od11A into the
        ' permission string. For example, card FFFFFFFF must come back as FF, FF, FF, FF.
        If Od4A + Od5A + Od6A + Od7A = Karta And Od8A + Od9A + Od10A + Od11A = Uprawnienia Then
            MsgBox("Polecenie wykonane", MsgBoxStyle.Information, "Zalvanix")
        Else
            MsgBox("Karta nie została wpisana do urządzenia", MsgBoxStyle.Critical, "Zalvanix")
        End If
    End Sub
    ''' <summary>
    ''' Reloads the grid with every crew row in Lp order after clearing the edit frame, and uses
    ''' Tasma as a progress bar sized to the record count.
    ''' </summary>
    Private Sub Wpisywanie_tabeli_zaloga()
        On Error Resume Next
        Klawisz_Wpisz_karty.Enabled = True
        Klawisz_Sprawdz_karte.Enabled = True
        Klawisz_Nowa_pozycja.Enabled = True
        TabelaZa.RowsDefaultCellStyle.SelectionBackColor = Color.White

        Czyszczenie_ramki_edycja()

        TabelaZa.Rows.Clear()
        TabelaZa.Refresh()
        Dim cn As Connection
        Dim rs As Recordset
        Dim str As String

        str = "SELECT * FROM zaloga ORDER BY Lp"


        cn = New Connection
        cn.Open(string_bazy)

        rs = New Recordset
        rs.ActiveConnection = cn
        rs.Open(str, cn, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        ' An empty table leaves the grid cleared and the progress bar untouched.
        If rs.RecordCount = 0 Then
        Else
            Tasma.Maximum = 0
            ' Moving to the last record before reading RecordCount makes the count cover the whole
            ' result; MoveFirst then rewinds for the copy loop.
            rs.MoveLast()
            Tasma.Maximum = rs.RecordCount
            rs.MoveFirst()

            Tasma.Value = 0
            While rs.EOF = False
                ' Lp is placed in both the first and the fourth grid column.
                TabelaZa.Rows.Add(rs.Fields("Lp").Value, rs.Fields("Nazwisko").Value, rs.Fields("NumKarty").Value, rs.Fields("Lp").Value)
                Tasma.Value = Tasma.Value + 1
                rs.MoveNext()
            End While
        End If

        Tasma.Value = 0
        rs.Close()
        cn.Close()
    End Sub

    ''' <summary>
    ''' Loads the crew record numbered Autonumer into the edit frame.
    ''' </summary>
    Private Sub Wypelnianie_rubryk_szukanie_Lp()
        ' procedura edycji rekordu w bazie zaloga
        On Error Resume Next

        Dim cn As Connection
        Dim rs As Recordset
        Dim str As String

        str = "SELECT * FROM zaloga WHERE [Lp] LIKE '" + Replace(Autonumer, "'", "''") + "' ORDER BY Lp"

        cn = New Connection
        cn.Open(string_bazy)

        rs = New Recordset
        rs.ActiveConnection = cn
        rs.Open(str, cn, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        ' The frame is cleared first, so if the record is missing and the field reads fail, the
        ' name and card boxes stay blank while the code box still shows Autonumer.
        Czyszczenie_ramki_edycja()

        edycjaKod.Text = Autonumer
        edycjaKod.Refresh()

        edycjaNazwisko.Text = rs.Fields("Nazwisko").Value
        edycjaNazwisko.Refresh()

        edycjaKarta.Text = rs.Fields("NumKarty").Value
        edycjaKarta.Refresh()

        rs.Close()
        cn.Close()
    End Sub

    Private Sub Czyszczenie_ramki_edycja()
        ' procedura czyszczenia pól ramki edycja
        On Error Resume Next
        edycjaNazwisko.Text = ""
        edycjaNazwisko.Refresh()

        edycjaKod.Text = ""
        edycjaKod.Refresh()

        edycjaKarta.Text = ""
        edycjaKarta.Refresh()
    End Sub

    ''' <summary>
    ''' Reads pending events from device 0 over USB. If all were read or the user agrees, it erases
    ''' them, sets the device time and retests the line.
    ''' </summary>
    Private Sub Czytaj_wybrana()
        ' procedura odczytu urządzenia
        On Error Resume Next
        Ktora = 0

        ' Builds today's date as year, two-digit month and two-digit day; month 3 and day 7 append
        ' 03 then 07.
        DataDzisiejsza = Today.Year
        If Today.Month < 10 Then
            DataDzisiejsza = DataDzisiejsza & "0" & Today.Month
        Else
            DataDzisiejsza = DataDzisiejsza & Today.Month
        End If
        If Today.Day < 10 Then
            DataDzisiejsza = DataDzisiejsza & "0" & Today.Day
        Else
            DataDzisiejsza = DataDzisiejsza & Today.Day
        End If


        ' These are preset markers: if the gate read fails, TransmBR stays XX and the USB branch
        ' is skipped.
        TransmBR = "XX"
        AdresBR = "XX"

        Dim cn As Connection
        Dim rs As Recordset
        Dim str As String
        str = "SELECT * FROM gate WHERE [Num] LIKE '" & Ktora & "' "

        cn = New Connection
        cn.Open(string_bazy)

        rs = New Recordset
        rs.ActiveConnection = cn
        rs.Open(str, cn, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        TransmBR = rs.Fields("Transmisja").Value
        AdresBR = rs.Fields("Adres").Value
        TypBR = rs.Fields("Typ").Value
        ' Par1 to Par6 are copied into form fields for the USB routines; this routine does not use
        ' them itself.
        Par_Prz = rs.Fields("Par1").Value
        Par_Max = rs.Fields("Par2").Value
        Par_Rez = rs.Fields("Par3").Value
        Par_Prg = rs.Fields("Par4").Value
        Par_Blo = rs.Fields("Par5").Value
        Par_Baj = rs.Fields("Par6").Value


        rs.Close()
        cn.Close()
        Dim Odp As String
        If TransmBR = "USB" Then
            Test_linii_USB()
            Sleep(500)
            ' The pending count comes from two reply bytes of the line test, Od5 high and Od4 low,
            ' divided by 8. Od5 1 and Od4 0 give 256 / 8 = 32.
            DoOdczytania.Text = (Od5 * 256 + Od4) / 8


            DoOdczytania.Refresh()
            ' With nothing to read the routine returns at once, so the count boxes below are not
            ' cleared in that case.
            If DoOdczytania.Text = "0" Or DoOdczytania.Text = "" Then
                Exit Sub
            End If
            Czytanie_linii_USB()
            Sleep(300)
            ' If fewer records were read than reported, the user decides whether to erase anyway;
            ' otherwise erasing goes ahead.
            If CInt(DoOdczytania.Text) > CInt(Odczytanych.Text) Then
                Odp = MsgBox("Nie zostały odczytane wszystkie rekordy. Czy mimo to skasować dane?", MsgBoxStyle.YesNo, "Zalvanix")
            Else
                Odp = vbYes
            End If

            If Odp = vbYes Then
                Kasowanie_Zdarzen_USB()
                Sleep(300)
                Ustaw_Czas_USB()
                Sleep(300)
                Test_linii_USB()
            End If

        End If

        DoOdczytania.Text = ""
        DoOdczytania.Refresh()
        Odczytanych.Text = ""
        Odczytanych.Refresh()
        txtRekord.Text = ""
        txtRekord.Refresh()
    End Sub


    ''' <summary>
    ''' Computes a 16-bit CRC over the sixteen hex strings Od1A to Od16A, leaving the high byte in
    ''' CRC_H and the low byte in CRC_L.
    ''' </summary>
    Private Sub LICZENIE_CCITT_HEX()
        '  LICZENIE CYKLICZNEGO KODU NADMIAROWEGO Z OŚMIU LINII DANYCH  - HEX
        On Error Resume Next
        Dim CRC_String As String
        Dim Dlugosc As Integer
        Dim Licznik As Short
        Dim Licznik1 As Short
        Dim Bit As String

        ' Each part must be exactly two hex digits, since the loop reads the string in
        ' two-character steps; a shorter or longer part shifts every later byte.
        CRC_String = Od1A + Od2A + Od3A + Od4A + Od5A + Od6A + Od7A + Od8A + Od9A + Od10A + Od11A + Od12A + Od13A + Od14A + Od15A + Od16A
        ' ------------------------------------- warunki początkowe
        CRC_H = 255
        CRC_L = 255
        ' Two zero bytes are appended so the register is shifted through completely after the last
        ' data byte; the result needs no separate final step.
        CRC_String = CRC_String + "0000"
        ' ------------------------------------- obliczenia odpowiednich bitów
        Dlugosc = Len(CRC_String)
        ' Licznik walks the string in steps of 2 from position 1. With 36 characters it visits 1,
        ' 3 and so on to 35, which is 18 bytes: 16 data bytes and 2 zero bytes.
        Licznik = 1

        Do

            Bit = Mid$(CRC_String, Licznik, 2)

            Bit = Hex_Dec(Bit)

            Licznik1 = 8

            Do While Licznik1 > 0

                ' The register is CRC_H:CRC_L, and each message bit, most significant first, is
                ' shifted into its bottom. When the top bit is set, XORing 88 and 10 hex before
                ' the shift and inverting the shifted-in bit together equal shifting the bit in
                ' and then XORing with the CCITT polynomial 1021 hex.
                If CRC_H > 127 Then

                    CRC_H = CRC_H Xor &H88
                    CRC_L = CRC_L Xor &H10

                    ' A set top bit of CRC_L carries into the bottom of CRC_H as the pair is
                    ' shifted left.
                    If CRC_L > 127 Then
                        CRC_H = CRC_H * 2 Mod 256
                        CRC_H = CRC_H + 1
                    Else
                        CRC_H = CRC_H * 2 Mod 256
                    End If
                    ' In this branch a set message bit shifts in 0 and a clear one shifts in 1,
                    ' which supplies the lowest bit of the polynomial.
                    If Bit > 127 Then
                        CRC_L = CRC_L * 2 Mod 256
                    Else
                        CRC_L = CRC_L * 2 Mod 256
                        CRC_L = CRC_L + 1
                    End If
                Else
                    CRC_H = CRC_H Xor &H0
                    CRC_L = CRC_L Xor &H0
                    If CRC_L > 127 Then
                        CRC_H = CRC_H * 2 Mod 256
                        CRC_H = CRC_H + 1
                    Else
                        CRC_H = CRC_H * 2 Mod 256
                    End If
                    If Bit > 127 Then
                        CRC_L = CRC_L * 2 Mod 256
                        CRC_L = CRC_L + 1
                    Else
                        CRC_L = CRC_L * 2 Mod 256
                    End If
                End If
                ' Bit is doubled mod 256 so its next bit becomes the top bit tested above.
                Bit = Bit * 2 Mod 256
                Licznik1 = Licznik1 - 1
                'reduce licznik1 bit counter by 1 
                'loop back until 8 bits are done
            Loop
            '        ...and loop back for the next message byte
            Licznik = Licznik + 2

        Loop While Licznik < Dlugosc
        '     At this point,the CRC calculation are done
    End Sub
    ''' <summary>
    ''' Computes the same CRC as LICZENIE_CCITT_HEX, but over the numeric bytes S1 to S16, which are
    ''' first turned into two-digit hex.
    ''' </summary>
    Private Sub LICZENIE_CCITT()
        '  LICZENIE CYKLICZNEGO KODU NADMIAROWEGO Z OŚMIU LINII DANYCH
        On Error Resume Next
        Dim CRC_String As String
        Dim Dlugosc As Integer
        Dim Licznik As Short
        Dim Licznik1 As Short
        Dim Bit As String


        Dim TOP1 As String
        ' Hex gives a single digit below 16, so a zero is prefixed: S1 = 10 gives A, then 0A. A
        ' value above 255 would yield more than two digits and misalign the byte pairs.
        TOP1 = Hex(S1) : If Len(TOP1) < 2 Then TOP1 = "0" & TOP1
        Dim TOP2 As String
        TOP2 = Hex(S2) : If Len(TOP2) < 2 Then TOP2 = "0" & TOP2
        Dim TOP3 As String
        TOP3 = Hex(S3) : If Len(TOP3) < 2 Then TOP3 = "0" & TOP3
        Dim TOP4 As String
        TOP4 = Hex(S4) : If Len(TOP4) < 2 Then TOP4 = "0" & TOP4
        Dim TOP5 As String
        TOP5 = Hex(S5) : If Len(TOP5) < 2 Then TOP5 = "0" & TOP5
        Dim TOP6 As String
        TOP6 = Hex(S6) : If Len(TOP6) < 2 Then TOP6 = "0" & TOP6
        Dim TOP7 As String
        TOP7 = Hex(S7) : If Len(TOP7) < 2 Then TOP7 = "0" & TOP7
        Dim TOP8 As String
        TOP8 = Hex(S8) : If Len(TOP8) < 2 Then TOP8 = "0" & TOP8
        Dim TOP9 As String

        TOP9 = Hex(S9) : If Len(TOP9) < 2 Then TOP9 = "0" & TOP9
        Dim TOP10 As String
        TOP10 = Hex(S10) : If Len(TOP10) < 2 Then TOP10 = "0" & TOP10
        Dim TOP11 As String
        TOP11 = Hex(S11) : If Len(TOP11) < 2 Then TOP11 = "0" & TOP11
        Dim TOP12 As String
        TOP12 = Hex(S12) : If Len(TOP12) < 2 Then TOP12 = "0" & TOP12
        Dim TOP13 As String
        TOP13 = Hex(S13) : If Len(TOP13) < 2 Then TOP13 = "0" & TOP13
        Dim TOP14 As String
        TOP14 = Hex(S14) : If Len(TOP14) < 2 Then TOP14 = "0" & TOP14
        Dim TOP15 As String
        TOP15 = Hex(S15) : If Len(TOP15) < 2 Then TOP15 = "0" & TOP15
        Dim TOP16 As String
        TOP16 = Hex(S16) : If Len(TOP16) < 2 Then TOP16 = "0" & TOP16


        ' Nowe liczenie CRC:

        CRC_String = TOP1 + TOP2 + TOP3 + TOP4 + TOP5 + TOP6 + TOP7 + TOP8 + TOP9 + TOP10 + TOP11 + TOP12 + TOP13 + TOP14 + TOP15 + TOP16
        ' ------------------------------------- warunki początkowe
        CRC_H = 255
        CRC_L = 255
        CRC_String = CRC_String + "0000"
        ' ------------------------------------- obliczenia odpowiednich bitów
        Dlugosc = Len(CRC_String)
        Licznik = 1

        Do

            Bit = Mid$(CRC_String, Licznik, 2)

            Bit = Hex_Dec(Bit)

            Licznik1 = 8

            Do While Licznik1 > 0

                If CRC_H > 127 Then

                    CRC_H = CRC_H Xor &H88
                    CRC_L = CRC_L Xor &H10

                    If CRC_L > 127 Then
                        CRC_H = CRC_H * 2 Mod 256
                        CRC_H = CRC_H + 1
                    Else
                        CRC_H = CRC_H * 2 Mod 256
                    End If
                    If Bit > 127 Then
                        CRC_L = CRC_L * 2 Mod 256
                    Else
                        CRC_L = CRC_L * 2 Mod 256
                        CRC_L = CRC_L + 1
                    End If
                Else
                    CRC_H = CRC_H Xor &H0
                    CRC_L = CRC_L Xor &H0
                    If CRC_L > 127 Then
                        CRC_H = CRC_H * 2 Mod 256
                        CRC_H = CRC_H + 1
                    Else
                        CRC_H = CRC_H * 2 Mod 256
                    End If
                    If Bit > 127 Then
                        CRC_L = CRC_L * 2 Mod 256
                        CRC_L = CRC_L + 1
                    Else
                        CRC_L = CRC_L * 2 Mod 256
                    End If
                End If
                Bit = Bit * 2 Mod 256
                Licznik1 = Licznik1 - 1
                'reduce licznik1 bit counter by 1
                'loop back until 8 bits are done
            Loop
            '        ...and loop back for the next message byte
            Licznik = Licznik + 2

        Loop While Licznik < Dlugosc
        '     At this point,the CRC calculation are done
    End Sub


    ''' <summary>
    ''' Rebuilds the list of available COM ports on every tick of TimerPort.
    ''' </summary>
    Private Sub TimerPort_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimerPort.Tick
        ListaDostepnychPortowCom()

    End Sub

    ''' <summary>
    ''' Probes the port chosen in cboPort for the reader. The box turns green when the expected
    ''' reply arrives and red when eight other bytes arrive.
    ''' </summary>
    Private Sub Czy_jest_czytnik_USB()
        On Error Resume Next

        ' Clearing the reply fields first keeps an old reply from being compared if no bytes are
        ' read.
        Od1 = "0"
        Od2 = "0"
        Od3 = "0"
        Od4 = "0"
        Od5 = "0"
        Od6 = "0"
        Od7 = "0"
        Od8 = "0"

        SerialPort1.PortName = cboPort.Text
        SerialPort1.Open()
        ' The query is eight characters, codes 235, 187, 123 for the brace, and five zeros, turned
        ' into bytes with the system default encoding.
        Dim Wysylam As String = Chr(235) & Chr(187) & "{" & Chr(0) & Chr(0) & Chr(0) & Chr(0) & Chr(0)
        Dim ByteData() As Byte = System.Text.Encoding.Default.GetBytes(Wysylam)
        SerialPort1.Write(ByteData, 0, ByteData.Length)
        Sleep(20)
        ' After a 20 ms wait the reply is read only when exactly eight bytes are waiting; any
        ' other count leaves the colour unchanged.
        If SerialPort1.BytesToRead = 8 Then
            Od1 = SerialPort1.ReadByte
            Od2 = SerialPort1.ReadByte
            Od3 = SerialPort1.ReadByte
            Od4 = SerialPort1.ReadByte
            Od5 = SerialPort1.ReadByte
            Od6 = SerialPort1.ReadByte
            Od7 = SerialPort1.ReadByte
            Od8 = SerialPort1.ReadByte

            ' The comparison expects two hex digits per byte from Dec_Hex, as the 16-character
            ' reference string holds eight bytes.
            If Dec_Hex(Od1) & Dec_Hex(Od2) & Dec_Hex(Od3) & Dec_Hex(Od4) & Dec_Hex(Od5) & Dec_Hex(Od6) & Dec_Hex(Od7) & Dec_Hex(Od8) = "EA00010203040000" Then
                cboPort.BackColor = Color.GreenYellow
            Else
                cboPort.BackColor = Color.Red
            End If

        End If
        ' Under Resume Next this close still runs after a failing step in between, so a port
        ' opened here is closed again.
        SerialPort1.Close()


    End Sub
End Class
