' Finds a card reader among the serial ports and reads cards from it through SerialPort1, by
' writing a fixed eight-byte command and reading an eight-byte reply after a short pause. The port
' search tries each cboPort entry in turn. It keeps the first port whose reply matches a fixed
' pattern in PortCz and enables Klawisz_Czytaj; if no port matches, it clears PortCz and disables
' the button. The two card reads turn reply bytes three to six into hex with Dec_Hex. One shows
' the result and the other stores it in KartaX. Reply bytes pass through the shared fields Od1 to
' Od8.
Partial Public Class Program
    Inherits System.Windows.Forms.Form



    '=============================================================================================
    '=============================================================================================
    'Przeszukiwanie portow, gdzie znajduje sie czytnik TTL USB z odpowiednia unikalna karta
    Private Sub Przeszukaj_porty_znajdz_czytnik_USB()
        ' With On Error Resume Next, a port that fails to open, write or read does not stop the
        ' search; the loop moves on to the next entry.
        On Error Resume Next
        Dim Inicjalizacja As String
        Dim Inicjalizacja_B() As Byte
        Dim I As Integer

        For I = 0 To cboPort.Items.Count - 1
            cboPort.SelectedIndex = I
            SerialPort1.PortName = cboPort.Text
            SerialPort1.Open()
            Inicjalizacja = Chr(235) & Chr(187) & "{" & vbNullChar & vbNullChar & vbNullChar & vbNullChar & vbNullChar
            Inicjalizacja_B = System.Text.Encoding.Default.GetBytes(Inicjalizacja)
            SerialPort1.Write(Inicjalizacja_B, 0, Inicjalizacja_B.Length)
            Sleep(20)
            ' The box stays empty unless a port matches, so after a failed search cboPort shows no
            ' port.
            cboPort.Text = ""
            ' Only a reply of exactly eight waiting bytes counts here, while the card reads accept
            ' eight or more.
            If SerialPort1.BytesToRead = 8 Then
                Od1 = SerialPort1.ReadByte()
                Od2 = SerialPort1.ReadByte()
                Od3 = SerialPort1.ReadByte()
                Od4 = SerialPort1.ReadByte()
                Od5 = SerialPort1.ReadByte()
                Od6 = SerialPort1.ReadByte()
                Od7 = SerialPort1.ReadByte()
                Od8 = SerialPort1.ReadByte()
                ' Each byte gives two hex digits, so the eight bytes form sixteen characters; the
                ' first port that matches ends the search.
                If Dec_Hex(Od1) & Dec_Hex(Od2) & Dec_Hex(Od3) & Dec_Hex(Od4) & Dec_Hex(Od5) & Dec_Hex(Od6) & Dec_Hex(Od7) & Dec_Hex(Od8) = "EA00010203040000" Then
                    SerialPort1.Close()
                    cboPort.Text = cboPort.Items(cboPort.SelectedIndex).ToString
                    PortCz = cboPort.Text
                    Klawisz_Czytaj.Enabled = True
                    Exit Sub
                End If
            End If
            SerialPort1.Close()
        Next
        PortCz = ""
        Klawisz_Czytaj.Enabled = False
    End Sub


    '=============================================================================================
    '=============================================================================================
    'Odczytaj karte z czytnika kart RFID
    Private Sub Odczytaj_karte_USB()
        On Error Resume Next
        Dim Inicjalizacja As String
        Dim Inicjalizacja_B() As Byte
        ' These resets matter when fewer than eight bytes arrive: Dec_Hex turns each "0" into
        ' "00", so the message shows "00000000".
        Od1 = "0"
        Od2 = "0"
        Od3 = "0"
        Od4 = "0"
        Od5 = "0"
        Od6 = "0"
        Od7 = "0"
        Od8 = "0"
        ' Takes the port shown in cboPort, not the stored PortCz.
        SerialPort1.PortName = cboPort.Text
        SerialPort1.Open()
        Inicjalizacja = Chr(235) & Chr(187) & Chr(155) & vbNullChar & vbNullChar & vbNullChar & vbNullChar & vbNullChar
        Inicjalizacja_B = System.Text.Encoding.Default.GetBytes(Inicjalizacja)
        SerialPort1.Write(Inicjalizacja_B, 0, Inicjalizacja_B.Length)
        Sleep(20)
        ' When more than eight bytes are waiting, only the first eight are read.
        If SerialPort1.BytesToRead >= 8 Then
            Od1 = SerialPort1.ReadByte()
            Od2 = SerialPort1.ReadByte()
            Od3 = SerialPort1.ReadByte()
            Od4 = SerialPort1.ReadByte()
            Od5 = SerialPort1.ReadByte()
            Od6 = SerialPort1.ReadByte()
            Od7 = SerialPort1.ReadByte()
            Od8 = SerialPort1.ReadByte()
        End If
        SerialPort1.Close()
        ' Shows bytes three to six as eight hex digits; for example, bytes 18, 52, 86 and 120 give
        ' "12345678".
        MsgBox(Dec_Hex(Od3) & Dec_Hex(Od4) & Dec_Hex(Od5) & Dec_Hex(Od6))
    End Sub


    '=============================================================================================
    '=============================================================================================
    'Zamien Dec na Hex
    Function Dec_Hex(ByVal Znak)
        On Error Resume Next
        Dim Hh As String
        ' Hex returns uppercase digits without padding, so values below 16 get a leading zero: 10
        ' gives "A" and then "0A", and 255 gives "FF".
        Hh = Hex(Znak)
        If Len(Hh) < 2 Then Hh = "0" & Hh
        Dec_Hex = Hh
    End Function


    '=============================================================================================
    '=============================================================================================
    'Odczyt karty w biezaccym stanie, bez przeszukiwania portow
    Private Sub Czytnik_kart_USB_odczyt_karty()
        On Error Resume Next
        Dim Inicjalizacja As String
        Dim Inicjalizacja_B() As Byte
        Od1 = "0"
        Od2 = "0"
        Od3 = "0"
        Od4 = "0"
        Od5 = "0"
        Od6 = "0"
        Od7 = "0"
        Od8 = "0"
        ' Depends on PortCz being set by the port search, which sets it only when a port matched.
        SerialPort1.PortName = PortCz
        SerialPort1.Open()
        Inicjalizacja = Chr(235) & Chr(187) & Chr(155) & vbNullChar & vbNullChar & vbNullChar & vbNullChar & vbNullChar
        Inicjalizacja_B = System.Text.Encoding.Default.GetBytes(Inicjalizacja)
        SerialPort1.Write(Inicjalizacja_B, 0, Inicjalizacja_B.Length)
        Sleep(20)
        If SerialPort1.BytesToRead >= 8 Then
            Od1 = SerialPort1.ReadByte()
            Od2 = SerialPort1.ReadByte()
            Od3 = SerialPort1.ReadByte()
            Od4 = SerialPort1.ReadByte()
            Od5 = SerialPort1.ReadByte()
            Od6 = SerialPort1.ReadByte()
            Od7 = SerialPort1.ReadByte()
            Od8 = SerialPort1.ReadByte()
        End If

        SerialPort1.Close()
        ' Holds the same four bytes the message-box read shows; with no reply it is "00000000".
        KartaX = Dec_Hex(Od3) & Dec_Hex(Od4) & Dec_Hex(Od5) & Dec_Hex(Od6)
    End Sub

End Class
