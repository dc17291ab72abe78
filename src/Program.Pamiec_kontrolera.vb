' Sends 16-byte request frames to a device on the serial port named by PortUSB and collects its
' 16-byte reply, with three variants that differ in the third byte and in the payload bytes. Each
' method fills the shared fields S1–S16, writes them, then polls for up to a few seconds until 16
' bytes are buffered and the first of them is EB, storing the reply bytes in Od1–Od16. Callers
' must set PortUSB, Ktora and, where used, AdrHI, AdrLO, Karta and Uprawnienia beforehand. Results
' are left in class fields rather than returned.
Partial Public Class Program
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Sends a frame with third byte 191, carrying Karta, Uprawnienia and the address AdrHI/AdrLO,
    ''' then waits up to three seconds. It leaves the reply as numbers in Od1–Od16 and as Dec_Hex
    ''' text in Od1A–Od16A.
    ''' </summary>
    Private Sub Wpisz_na_adresie_USB()
        ' Any failing statement, such as opening a busy port, is skipped and execution goes on
        ' with the next one, so callers never see an exception and must judge success from the Od
        ' fields.
        On Error Resume Next

        ' Only the first four reply bytes and their text forms are cleared here; Od5–Od16 keep
        ' values from an earlier call until a new reply overwrites them.
        Od1 = 0
        Od2 = 0
        Od3 = 0
        Od4 = 0
        Od1A = 0
        Od2A = 0
        Od3A = 0
        Od4A = 0

        ' Tasma covers 0 to 3 so it can follow the three-second wait below.
        Tasma.Minimum = 0
        Tasma.Maximum = 3
        Tasma.Value = 0

        S1 = 235
        S2 = 187
        S3 = 191
        S4 = Ktora
        ' Karta is read as four two-character pairs at positions 1, 3, 5 and 7, so it needs eight
        ' characters; a shorter string gives Mid empty or one-character pieces for the missing
        ' pairs.
        S5 = Hex_Dec(Mid(Karta, 1, 2))
        S6 = Hex_Dec(Mid(Karta, 3, 2))
        S7 = Hex_Dec(Mid(Karta, 5, 2))
        S8 = Hex_Dec(Mid(Karta, 7, 2))
        S9 = Hex_Dec(Mid(Uprawnienia, 1, 2))
        S10 = Hex_Dec(Mid(Uprawnienia, 3, 2))
        S11 = Hex_Dec(Mid(Uprawnienia, 5, 2))
        S12 = Hex_Dec(Mid(Uprawnienia, 7, 2))
        S13 = 0
        S14 = AdrHI
        S15 = AdrLO

        ' Checksum is the sum of the first fifteen bytes kept to one byte; for example,
        ' 235+187+191+1 with all other bytes zero is 614, and 614 Mod 256 = 102.
        S16 = (S1 + S2 + S3 + S4 + S5 + S6 + S7 + S8 + S9 + S10 + S11 + S12 + S13 + S14 + S15) Mod 256

        SerialPort1.PortName = PortUSB
        SerialPort1.Open()

        Dim d = Chr(S1) & Chr(S2) & Chr(S3) & Chr(S4) & Chr(S5) & Chr(S6) & Chr(S7) & Chr(S8) & Chr(S9) & Chr(S10) & Chr(S11) & Chr(S12) & Chr(S13) & Chr(S14) & Chr(S15) & Chr(S16)
        ' The 16 values become characters and then bytes through the system default encoding
        ' before they go to the port.
        Dim data = System.Text.Encoding.Default.GetBytes(d)
        SerialPort1.Write(data, 0, data.Length)

        ' Timer counts seconds since midnight. Storing it in an Integer rounds away the fraction,
        ' so the wait can run up to half a second shorter or longer than three seconds. When Timer
        ' starts again from 0 at midnight, the start moves back a day with it.
        CzasStart = Timer
        Do While CzasStart + 3 > Timer
            If Timer < CzasStart - 1 Then CzasStart = CzasStart - 86400
            ' Nothing is read until a whole frame's worth is buffered; a first byte that is not EB
            ' is consumed and dropped, so the stream slides one byte per pass until a frame start
            ' lines up.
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
            ' The bar starts at 2 and rises with the seconds elapsed since the request was sent.
            Tasma.Value = 2 + (Timer - CzasStart)
        Loop

        ' The port is closed before conversion; on timeout the text fields reflect the cleared or
        ' older numeric values.
        SerialPort1.Close()
        Tasma.Value = 0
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

    ''' <summary>
    ''' Same exchange as the write variant, but with third byte 182 and zero card and permission
    ''' bytes, so only Ktora and the address travel to the device.
    ''' </summary>
    Private Sub Co_na_adresie_USB()
        On Error Resume Next
        Od1 = 0
        Od2 = 0
        Od3 = 0
        Od4 = 0
        Od1A = 0
        Od2A = 0
        Od3A = 0
        Od4A = 0

        Tasma.Minimum = 0
        Tasma.Maximum = 3
        Tasma.Value = 0

        S1 = 235
        S2 = 187
        S3 = 182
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
        S14 = AdrHI
        S15 = AdrLO

        ' Example: Ktora=1, AdrHI=0, AdrLO=16 gives 235+187+182+1+16 = 621, and 621 Mod 256 = 109.
        S16 = (S1 + S2 + S3 + S4 + S5 + S6 + S7 + S8 + S9 + S10 + S11 + S12 + S13 + S14 + S15) Mod 256

        SerialPort1.PortName = PortUSB
        SerialPort1.Open()

        Dim d = Chr(S1) & Chr(S2) & Chr(S3) & Chr(S4) & Chr(S5) & Chr(S6) & Chr(S7) & Chr(S8) & Chr(S9) & Chr(S10) & Chr(S11) & Chr(S12) & Chr(S13) & Chr(S14) & Chr(S15) & Chr(S16)
        Dim data = System.Text.Encoding.Default.GetBytes(d)
        SerialPort1.Write(data, 0, data.Length)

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
                    Exit Do
                End If
            End If
            Tasma.Value = 2 + (Timer - CzasStart)
        Loop

        SerialPort1.Close()
        Tasma.Value = 0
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

    ''' <summary>
    ''' Sends a frame with third byte 161 in which only Ktora varies, waits up to two seconds, and
    ''' stores the raw reply without hex text or progress updates.
    ''' </summary>
    Private Sub Kasowanie_Zdarzen_USB()
        On Error Resume Next

        ' Here the fields are cleared with the string "0" rather than the number 0.
        Od1 = "0"
        Od2 = "0"
        Od3 = "0"
        Od4 = "0"
        Od1A = "0"
        Od2A = "0"
        Od3A = "0"
        Od4A = "0"

        S1 = 235
        S2 = 187
        S3 = 161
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
        ' The address bytes are zero as well, so with Ktora=1 the checksum is 235+187+161+1 = 584,
        ' and 584 Mod 256 = 72.
        S14 = 0
        S15 = 0
        S16 = (S1 + S2 + S3 + S4 + S5 + S6 + S7 + S8 + S9 + S10 + S11 + S12 + S13 + S14 + S15) Mod 256

        SerialPort1.PortName = PortUSB
        SerialPort1.Open()

        Dim d = Chr(S1) & Chr(S2) & Chr(S3) & Chr(S4) & Chr(S5) & Chr(S6) & Chr(S7) & Chr(S8) & Chr(S9) & Chr(S10) & Chr(S11) & Chr(S12) & Chr(S13) & Chr(S14) & Chr(S15) & Chr(S16)
        Dim data = System.Text.Encoding.Default.GetBytes(d)
        SerialPort1.Write(data, 0, data.Length)

        CzasStart = Timer
        ' The timeout here is two seconds, one shorter than in the other two methods.
        Do While CzasStart + 2 > Timer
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

                    ' The reply's first fifteen bytes are summed the same way as the request
                    ' checksum, and the result is left in CRC, where it can be set against Od16,
                    ' the reply's own sixteenth byte.
                    CRC = (Od1 + Od2 + Od3 + Od4 + Od5 + Od6 + Od7 + Od8 + Od9 + Od10 + Od11 + Od12 + Od13 + Od14 + Od15) Mod 256

                    Exit Do
                End If
            End If
        Loop
        ' Unlike the other two methods, no Od1A–Od16A text is produced and Tasma is not touched.
        SerialPort1.Close()

    End Sub


End Class
