' Talks to a device over a serial port using 16-byte frames that start with byte 235 and end with
' the sum of the first fifteen bytes modulo 256. ListaDostepnychPortowCom keeps cboPort in step
' with the system's port list. Przeszukaj_porty_znajdz_kontroler probes those ports and stores in
' PortUSB the one whose reply qualifies. Czytanie_linii_USB then uses PortUSB and Ktora to request
' stored records one address at a time, appending each to two text files. Ustal_date_dla_zegara
' turns the current date and time into digit-per-nibble values and display strings, and the shared
' fields S1–S16 and Od1–Od16 hold the frames of both exchanges.
Imports System.IO.Ports

Partial Public Class Program
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Requests records by address until one comes back empty or invalid, or the address range
    ''' ends, showing the count and last record as it goes.
    ''' </summary>
    Private Sub Czytanie_linii_USB()

        ' Any failing statement, such as opening a missing port, is skipped and the next one runs.
        On Error Resume Next
        Tasma.Value = 0

        'Zmienne programu
        Dim wysylanie As Byte()
        ' Counts accepted records; only shown in Odczytanych, not used to stop the loop.
        Dim Odczytanych1 As Int16
        '------------------------------------------------------------------------------------
        Odczytanych1 = 0
        Tasma.Maximum = 3
        Tasma.Value = 1
        S1 = 235
        S2 = 187
        S3 = 177
        ' Ktora is the value set by the port search, so that search has to run first.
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
        Adres_HI = 0
        Adres_LO = 0
        Do
            S14 = Adres_HI
            S15 = Adres_LO
            ' Example for the first request with all other bytes zero: 235+187+177+Ktora 0 = 599,
            ' and 599 Mod 256 = 87.
            S16 = (S1 + S2 + S3 + S4 + S5 + S6 + S7 + S8 + S9 + S10 + S11 + S12 + S13 + S14 + S15) Mod 256
            ' Cleared so that a record that gets no reply does not repeat the previous one.
            Od4 = 0 : Od5 = 0 : Od6 = 0 : Od7 = 0
            ' The port is opened and closed once per record, so each request starts on a fresh
            ' connection.
            SerialPort1.PortName = PortUSB
            SerialPort1.Open()
            wysylanie = System.Text.Encoding.Default.GetBytes(Chr(S1) + Chr(S2) + Chr(S3) + Chr(S4) + Chr(S5) + Chr(S6) + Chr(S7) + Chr(S8) + Chr(S9) + Chr(S10) + Chr(S11) + Chr(S12) + Chr(S13) + Chr(S14) + Chr(S15) + Chr(S16))
            SerialPort1.Write(wysylanie, 0, wysylanie.Length)
            ' Timer counts seconds since midnight; a reply is awaited for up to three seconds.
            CzasStart = Timer
            Do While CzasStart + 3 > Timer
                ' Timer starts again from 0 at midnight, and the start moves back a day with it.
                If Timer < CzasStart - 1 Then CzasStart = CzasStart - 86400

                ' Nothing is read until a whole frame's worth of bytes is buffered; a first byte
                ' other than EB is dropped and polling goes on, which realigns on the next frame
                ' start.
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


                        CRC = (Od1 + Od2 + Od3 + Od4 + Od5 + Od6 + Od7 + Od8 + Od9 + Od10 + Od11 + Od12 + Od13 + Od14 + Od15) Mod 256
                        ' A record whose last byte is not that sum is not read.
                        If CRC <> Od16 Then Od4 = 0 : Od5 = 0 : Od6 = 0 : Od7 = 0
                        Exit Do

                    End If

                End If

                ' Moves the progress bar past 2 by the seconds waited, against the maximum of 3
                ' set above.
                Tasma.Value = 2 + (Timer - CzasStart)

            Loop

            ' Closed here for the normal path; the Close after the loop covers the exits taken
            ' from inside it.
            SerialPort1.Close()


            ' This joins the decimal values of bytes 4–7 as text, so "0000" comes only when all
            ' four are zero. That is taken as the end of the stored records, and so is a record that
            ' got no reply or a wrong sum.
            If Od4 & Od5 & Od6 & Od7 = "0000" Then Exit Do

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


            Odczytanych1 = Odczytanych1 + 1
            Odczytanych.Text = Odczytanych1
            Odczytanych.Refresh()

            ' When the current month is January and the record's month byte reads 12, the record's
            ' year is taken one lower: year "25" becomes 24, and a one-digit result is padded, so
            ' "10" becomes "09".
            If Mid(Today, 6, 2) = "01" Then
                If Od9A = "12" Then
                    Od8A = CInt(Od8A) - 1
                    If Len(Od8A) < 2 Then Od8A = "0" & Od8A
                End If

            End If

            ' Shows bytes 4 to 16 only, leaving out the three header bytes.
            txtRekord.Text = Od4A & Od5A & Od6A & Od7A & Od8A & Od9A & Od10A & Od11A & Od12A & Od13A & Od14A & Od15A & Od16A
            txtRekord.Refresh()

            '   Tu zapisujemy protokoly do plików....
            FileOpen(1, FolderPlikow & "\Rptxt\" & DataDzisiejsza & ".txt", OpenMode.Append)
            ' The first file gets the whole frame as hex text, one line per record, in a file
            ' named after DataDzisiejsza.
            PrintLine(1, Od1A + Od2A + Od3A + Od4A + Od5A + Od6A + Od7A + Od8A + Od9A + Od10A + Od11A + Od12A + Od13A + Od14A + Od15A + Od16A)
            FileClose(1)

            FileOpen(1, FolderPlikow & "\DS30\" & DataDzisiejsza & ".txt", OpenMode.Append)
            ' The second file gets bytes 4–7 followed by a date built as 20YY-MM-DD from bytes
            ' 8–10 and a time HH:MM from bytes 11–12.
            PrintLine(1, Od4A & Od5A & Od6A & Od7A & "  20" & Od8A & "-" & Od9A & "-" & Od10A & "  " & Od11A & ":" & Od12A)
            FileClose(1)


            ' Each record takes 8 address steps; at Adres_LO 248 the next step gives 256, which
            ' carries into Adres_HI.
            Adres_LO = Adres_LO + 8
            If Adres_LO = 256 Then
                Adres_HI = Adres_HI + 1
                Adres_LO = 0
            End If


            ' Stops after address 126:248, so at most 127 × 32 = 4064 records are requested.
            If Adres_HI = 127 And Adres_LO = 0 Then Exit Do

        Loop

        SerialPort1.Close()
        Tasma.Value = 0


    End Sub

    ''' <summary>
    ''' Builds clock values whose two nibbles hold the two decimal digits, plus display text,
    ''' reading Today as yyyy-MM-dd text by position.
    ''' </summary>
    Private Sub Ustal_date_dla_zegara()

        On Error Resume Next
        Dim NrDnia As Integer

        'Zerujemy dane
        Rok_zegara = ""
        Rok = ""
        Mies_zegara = ""
        Miesiac = ""
        Dzien_zegara = ""
        Dzien = ""
        Godz_zegara = ""
        Godz = ""
        Min_zegara = ""
        Min = ""
        Refresh()

        'Rok
        Rok_zegara = CInt(Mid(Today, 3, 1)) * 16 + CInt(Mid(Today, 4, 1))
        Rok = Mid(Today, 1, 4)

        'Miesiac
        Mies_zegara = CInt(Mid(Today, 6, 1)) * 16 + CInt(Mid(Today, 7, 1))
        Miesiac = Mid(Today, 6, 2)

        'Dzien tygodnia
        NrDnia = Weekday(Today, vbSunday)
        If NrDnia = "1" Then
            Mies_zegara = Mies_zegara
        ElseIf NrDnia = "2" Then
            Mies_zegara = Mies_zegara + 32
        ElseIf NrDnia = "3" Then
            Mies_zegara = Mies_zegara + 64
        ElseIf NrDnia = "4" Then
            Mies_zegara = Mies_zegara + 96
        ElseIf NrDnia = "5" Then
            Mies_zegara = Mies_zegara + 128
        ElseIf NrDnia = "6" Then
            Mies_zegara = Mies_zegara + 160
        ElseIf NrDnia = "7" Then
            Mies_zegara = Mies_zegara + 192
        End If

        'Dzien
        Dzien_zegara = CInt(Mid(Today, 9, 1)) * 16 + CInt(Mid(Today, 10, 1))
        Dzien = Mid(Today, 9, 2)

        'Godziny
        If Hour(TimeOfDay) < 10 Then
            Godz_zegara = Hour(TimeOfDay)
            Godz = "0" & Hour(TimeOfDay)
        Else
            Godz_zegara = Mid(Hour(TimeOfDay), 1, 1) * 16 + Mid(Hour(TimeOfDay), 2, 1)
            Godz = Hour(TimeOfDay)
        End If

        'Minuty
        If Minute(TimeOfDay) < 10 Then
            Min_zegara = Minute(TimeOfDay)
            Min = "0" & Minute(TimeOfDay)
        Else
            Min_zegara = Mid(Minute(TimeOfDay), 1, 1) * 16 + Mid(Minute(TimeOfDay), 2, 1)
            Min = Minute(TimeOfDay)
        End If

        ' Text forms of the same moment, in HH:MM and yyyy-MM-dd.
        Czas_akt = Godz & ":" & Min
        Data_akt = Rok & "-" & Miesiac & "-" & Dzien

    End Sub

    ''' <summary>
    ''' Rebuilds cboPort only when its count differs from the system list or any entry differs at
    ''' the same position; with COM1, COM3 in both, nothing is cleared and the selection stays.
    ''' </summary>
    Private Sub ListaDostepnychPortowCom()
        'Skanowanie portów i lista dostępnych portów

        Dim Index As Integer = 0

        Dim OdświeżPortCom As Boolean = False

        If cboPort.Items.Count = SerialPort.GetPortNames.Length Then
            For Each nazwaportu As String In SerialPort.GetPortNames
                If Not cboPort.Items(Index).Equals(nazwaportu) Then
                    OdświeżPortCom = True
                End If
                Index += 1
            Next
        Else
            OdświeżPortCom = True
        End If

        If OdświeżPortCom = False Then Exit Sub
        cboPort.Items.Clear()

        For Each nazwaportu As String In SerialPort.GetPortNames
            cboPort.Items.Add(nazwaportu)
        Next nazwaportu

    End Sub

    ''' <summary>
    ''' Tries each listed port in turn with a probe frame and keeps the first whose reply qualifies.
    ''' </summary>
    Private Sub Przeszukaj_porty_znajdz_kontroler()

        On Error Resume Next
        '''''''''''''''
        '   - przejście po listach portów 
        '    - wykrycie wystąpienia kontrolera
        '
        '---------------------------------------

        Tasma.Minimum = 0
        ' One progress step per listed port.
        Tasma.Maximum = cboPort.Items.Count
        Tasma.Value = 0

        Ktora = "0"
        For i As Integer = 0 To cboPort.Items.Count - 1
            Tasma.Value = Tasma.Value + 1
            'PŁYTKA 1 (Ta z USB)
            'Zmienne programu
            Dim wysylanie As Byte()
            'Wyzywamy zasób
            cboPort.SelectedIndex = i
            Refresh()
            'sprawdzenie czy płytka własnie pod tym adresem się odzywa. Jeśli nie to kolejny komputer...
            SerialPort1.PortName = cboPort.Text
            SerialPort1.Open()
            'Pisanie i Odczytanie Protokoly ZCX
            If SerialPort1.IsOpen Then

                ' Cleared per port so a reply from an earlier port cannot be read as this port's
                ' reply.
                Od1 = 0
                Od2 = 0
                Od3 = 0
                Od1A = "0"
                Od2A = "0"
                Od3A = "0"

                S1 = 235
                S2 = 187
                S3 = 175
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
                wysylanie = System.Text.Encoding.Default.GetBytes(Chr(S1) + Chr(S2) + Chr(S3) + Chr(S4) + Chr(S5) + Chr(S6) + Chr(S7) + Chr(S8) + Chr(S9) + Chr(S10) + Chr(S11) + Chr(S12) + Chr(S13) + Chr(S14) + Chr(S15) + Chr(S16))
                SerialPort1.Write(wysylanie, 0, wysylanie.Length)

                CzasStart = Timer
                ' Only one second is allowed for a reply during the search.
                Do While CzasStart + 1 > Timer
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

                            CRC = (Od1 + Od2 + Od3 + Od4 + Od5 + Od6 + Od7 + Od8 + Od9 + Od10 + Od11 + Od12 + Od13 + Od14 + Od15) Mod 256

                            Exit Do

                        End If

                    End If

                Loop

            End If

            SerialPort1.Close()
            ' Pauses 300 ms between one port and the next.
            Call Sleep(300)

            'Wyciagamy z odebranych danych numer wersji i nr seryjny DS30
            Od1A = Dec_Hex(Od1)
            Od2A = Dec_Hex(Od2)

            ' A reply whose second byte is C6, C0 or C2 ends the scan on this port.
            If Od1A = "EB" And Od2A = "C6" Then Exit For
            If Od1A = "EB" And Od2A = "C0" Then Exit For
            If Od1A = "EB" And Od2A = "C2" Then Exit For

        Next
        Tasma.Value = 0
        ' Only a port that ended the scan is saved, not the last port tried. The saved port is
        ' used again later, and an empty string is saved when no device answered.
        If Od1A = "EB" And (Od2A = "C6" Or Od2A = "C0" Or Od2A = "C2") Then
            PortUSB = cboPort.Text
            ' Stored under the application's title in the "Properties" section, so the port can be
            ' loaded again later.
            Call SaveSetting(My.Application.Info.Title, "Properties", "PortUSB", PortUSB)

        Else

            MsgBox("Urządzenie nie jest podłączone do komputera", MsgBoxStyle.Critical, "Zalvanix")
            PortUSB = ""
            Call SaveSetting(My.Application.Info.Title, "Properties", "PortUSB", "")

        End If

    End Sub

End Class
