Imports System.Threading
Imports ADODB

Public Class Start

    Private sxx As String = ""

    ''' <summary>
    ''' Built when the form is created from the machine name, pointing at the local SQLEXPRESS
    ''' instance with no database selected.
    ''' </summary>
    Protected cnStrTworzenieBazy As String = "Server=" + My.Computer.Name + "\SQLEXPRESS;DataBase=;Integrated Security=SSPI;"

    Private CzasStart As Integer
    Private KartaX As String
    Private RodzajCzytnika As String
    Private CzytnikKart As String
    Private Port As String
    Private PortCz As String
    Private CzasPin As Integer
    Private Czy_bazaSQL_otwarta As String
    Private Czy_tabelaSQL_otwarta As String
    Private Autonumer As String
    Private KodTymczasowy As String
    Private S1, S2, S3, S4, S5, S6, S7, S8, S9, S10, S11, S12, S13, S14, S15, S16 As Integer
    Private CRC_H As Int16
    Private CRC_L As Int16
    Private Elarminit As String
    Private RodzajProgramu As String
    Private WersjaProgramu As String
    ''' <summary>
    ''' Holds the error text that Zabezpieczenie_elarminit leaves for the timer tick to show when
    ''' Elarminit ends as "error".
    ''' </summary>
    Private Komunikat_int As String = ""
    Private Dana As String
    Private Znak As String
    Private Kd As String
    Private Kdd As String

    ''' <summary>
    ''' Blocks the calling thread, which here is the UI thread, so the form does not repaint while
    ''' it waits.
    ''' </summary>
    Private Sub Sleep(ByVal dwMilliseconds As Integer)
        Thread.Sleep(dwMilliseconds)
    End Sub

    ''' <summary>
    ''' Sets the shared profile variables (RodzajBaz, RodzajWersja and the others) for the "USB"
    ''' build. It also sets RodzajProgramu, which the licence file must match at characters 5–6.
    ''' </summary>
    Private Sub Start_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' With Resume Next, a failing statement is skipped silently, so later code must check
        ' state itself rather than rely on exceptions.
        On Error Resume Next
        RamkaSecure.Location = New System.Drawing.Point(0, 0)

        Jaki_Rodzaj_programu = "USB"
        WersjaProgramu = "20100910"
        NapisWersja.Text = "wersja: " & WersjaProgramu
        If Jaki_Rodzaj_programu = "USB" Then
            RodzajProgramu = "50"
            RodzajBaz = "MDB"
            RodzajWersja = "pelna"
            RodzajStanowisk = "jednostanowiskowy"
            RodzajOsob = "dowolna"
            RodzajPrzejsc = "1"
            NapisRodzaj.Text = "DS30-USB"
        End If
        ' The real work is deferred to the timer's first tick, so the form can appear before the
        ' file and database checks block it.
        Timer_otwieranie_formy.Enabled = True
    End Sub

    ''' <summary>
    ''' Performs all startup checks once, in order: template files, data folders, licence, database,
    ''' tables. Each fatal case shows a message and ends the process with End.
    ''' </summary>
    Private Sub Timer_otwieranie_formy_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer_otwieranie_formy.Tick
        On Error Resume Next
        ' Disabled first so the tick runs only once, even though later steps show modal message
        ' boxes.
        Timer_otwieranie_formy.Enabled = False
        Refresh()
        ' Wz.mdb is the template copied when no database exists. Both template files must be in
        ' the current directory or the program exits.
        If Not My.Computer.FileSystem.FileExists(My.Computer.FileSystem.CurrentDirectory & "\Wz.mdb") Then
            MsgBox("Brak pliku o nazwie Wz.mdb", MsgBoxStyle.Critical, "Zalvanix")
            End
        End If
        If Not My.Computer.FileSystem.FileExists(My.Computer.FileSystem.CurrentDirectory & "\Wz.xls") Then
            MsgBox("Brak pliku o nazwie Wz.xls", MsgBoxStyle.Critical, "Zalvanix")
            End
        End If
        ' The parent folder is created before the DS30 folder, so both the licence file and the
        ' database have a place to go.
        If Not My.Computer.FileSystem.DirectoryExists("C:\Zalvanix") Then
            My.Computer.FileSystem.CreateDirectory("C:\Zalvanix")
        End If
        If Not My.Computer.FileSystem.DirectoryExists("C:\Zalvanix\DS30") Then
            My.Computer.FileSystem.CreateDirectory("C:\Zalvanix\DS30")
        End If
        ' The "DEMO" branch is empty, so that build skips the licence check entirely.
        If Jaki_Rodzaj_programu = "DEMO" Then

        Else
            ' Elarminit comes back as "error", "czekaj" or "ok". With "czekaj" the routine returns
            ' early with the unlock frame visible, and no database work happens until the program
            ' is restarted.
            Zabezpieczenie_elarminit()
            If Elarminit = "error" Then
                MsgBox(Komunikat_int, MsgBoxStyle.Critical, "Zalvanix")
                End
            ElseIf Elarminit = "czekaj" Then
                RamkaSecure.Visible = True
                Exit Sub
            End If

        End If

        ' Jet OLE DB connection to the working copy of the database in the data folder.
        string_bazy = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source= C:\Zalvanix\DS30\zalvanix.mdb;Jet OLEDB:Database Password=DB_PASSWORD_PLACEHOLDER"

        NazwaKomputera = My.Computer.Name
        Autonumer = "99999"

        Dim cn As New ADODB.Connection
        ' If Open fails, the error is swallowed and the connection stays closed, which the State
        ' check below detects.
        cn.Open(string_bazy)
        Dim Przejscie As Integer
        Przejscie = cn.State
        ' Every path through this block ends the process. Even after a successful copy, the user
        ' must restart so the new file is opened from the top.
        If Przejscie = ADODB.ObjectStateEnum.adStateClosed Then
            MsgBox("Brak dostępu do bazy danych", MsgBoxStyle.Critical, "Zalvanix")
            cn.Close()
            Dim Odp As Integer
            Odp = MsgBox("Program nie może odnaleźć pliku bazy danych" & vbCrLf & "Czy chcesz otworzyć nową bazę?", MsgBoxStyle.YesNo, "Zalvanix")
            If Odp = vbYes Then
                If RodzajBaz = "MDB" Then
                    ' Cleared so that Err.Number afterwards reflects only the FileCopy result.
                    Err.Clear()
                    FileCopy(My.Computer.FileSystem.CurrentDirectory & "\Wz.mdb", "C:\Zalvanix\DS30\zalvanix.mdb")
                    If Err.Number <> 0 Then MsgBox("Baza nie została utworzona", MsgBoxStyle.Critical, "Zalvanix") : End
                End If
            Else
                End
            End If
            MsgBox("Baza została utworzona, proszę ponownie uruchomić program", MsgBoxStyle.Information, "Zalvanix")
            End
        End If
        'SELECT FROM GATE
        Dim SqlZapytanie1 As String
        Dim rstGate As Recordset
        SqlZapytanie1 = "SELECT * FROM gate"
        rstGate = New Recordset
        rstGate.ActiveConnection = cn
        ' Opening a query on a missing table raises an error that is skipped, leaving the
        ' recordset closed. That closed state is taken to mean the table does not exist.
        rstGate.Open(SqlZapytanie1, cn, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        Przejscie = rstGate.State
        rstGate.Close()
        If Przejscie = ADODB.ObjectStateEnum.adStateClosed Then
            'dostęp do tabeli jest niemożliwy
            Dim SqlTworzenieTabeli As Object
            ' Lp is an auto-numbered key, and the remaining columns are nullable text fields of
            ' the widths shown.
            SqlTworzenieTabeli = "CREATE TABLE gate" & _
                     " (Lp int IDENTITY" & _
                     ",Num NVarChar(3) NULL" & _
                     ",Nazwa NVarChar(20) NULL" & _
                     ",Status NVarChar(3) NULL" & _
                     ",Typ NVarChar(8) NULL" & _
                     ",Par1 NVarChar(3) NULL" & _
                     ",Par2 NVarChar(3) NULL" & _
                     ",Par3 NVarChar(3) NULL" & _
                     ",Par4 NVarChar(3) NULL" & _
                     ",Par5 NVarChar(3) NULL" & _
                     ",Par6 NVarChar(3) NULL" & _
                     ",HI NVarChar(3) NULL" & _
                     ",LO NVarChar(3) NULL" & _
                     ",Wjazd NVarChar(10) NULL" & _
                     ",Ln0 NVarChar(20) NULL" & _
                     ",Ln1 NVarChar(20) NULL" & _
                     ",Ln2 NVarChar(20) NULL" & _
                     ",Ln3 NVarChar(20) NULL" & _
                     ",Ln4 NVarChar(20) NULL" & _
                     ",Ln5 NVarChar(20) NULL" & _
                     ",Ln6 NVarChar(20) NULL" & _
                     ",Ln7 NVarChar(20) NULL" & _
                     ",Transmisja NVarChar(20) NULL" & _
                     ",Adres NVarChar(20) NULL" & _
                     ")"
            ' Runs on the same open connection, so the table exists for the rest of the program
            ' after the first run.
            cn.Execute(SqlTworzenieTabeli)
        End If
        'SELECT FROM worker
        'Sprawdzamy czy tabela "zaloga" istnieje w bazie zalvanix
        Dim SqlZapytanieZa As String
        Dim rstZaloga As Recordset
        SqlZapytanieZa = "SELECT * FROM zaloga"
        rstZaloga = New Recordset
        rstZaloga.ActiveConnection = cn
        ' Uses the same closed-state probe as for gate, this time for the zaloga table.
        rstZaloga.Open(SqlZapytanieZa, cn, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        Przejscie = rstZaloga.State
        rstZaloga.Close()
        'Zmienna Przejscie=0 jeżeli dostęp jest niemożliwy (nie ma tabeli w bazie
        If Przejscie = ADODB.ObjectStateEnum.adStateClosed Then
            'dostęp do tabeli jest niemożliwy
            Dim SqlTworzenieTabeli As String
            ' Creates the zaloga table with an auto-numbered Lp, a 40-character Nazwisko and two
            ' 8-character fields.
            SqlTworzenieTabeli = "CREATE TABLE zaloga" & _
                     " (Lp int IDENTITY" & _
                     ",Nazwisko NVarChar(40) NULL" & _
                     ",NumKarty NVarChar(8) NULL" & _
                     ",L0 NVarChar(8) NULL" & _
                     ")"
            cn.Execute(SqlTworzenieTabeli)
        End If
        'zamykam połączenie z bazą
        cn.Close()
        cn = Nothing
    End Sub

    ''' <summary>
    ''' Shows the Program form modally, then closes it and drops the reference so the next click
    ''' gets a fresh instance.
    ''' </summary>
    Private Sub Klawisz_Program_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Klawisz_Program.Click
        On Error Resume Next
        Program.ShowDialog()
        Program.Close()
        Program = Nothing
        Refresh()
    End Sub

    Private Sub Klawisz_Koniec_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Klawisz_Koniec.Click
        On Error Resume Next
        End
    End Sub

    ''' <summary>
    ''' Checks the unlock code typed for the challenge in Text_blok. Each of its first six
    ''' characters goes through Koduj, and the result must equal Text_rozb exactly. A character
    ''' outside 0–9 leaves Kdd as it was, so the previous character's output is repeated.
    ''' </summary>
    Private Sub Klawisz_potwierdzenie_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Klawisz_potwierdzenie.Click
        On Error Resume Next
        Dana = Text_blok.Text
        Znak = ""
        Kd = Mid(Dana, 1, 1)
        Koduj()
        Znak = Znak & Kdd
        Kd = Mid(Dana, 2, 1)
        Koduj()
        Znak = Znak & Kdd
        Kd = Mid(Dana, 3, 1)
        Koduj()
        Znak = Znak & Kdd
        Kd = Mid(Dana, 4, 1)
        Koduj()
        Znak = Znak & Kdd
        Kd = Mid(Dana, 5, 1)
        Koduj()
        Znak = Znak & Kdd
        Kd = Mid(Dana, 6, 1)
        Koduj()
        Znak = Znak & Kdd
        If Znak = Text_rozb.Text Then
            ' Input reads only the first field of the file, so the licence text must contain no
            ' comma.
            FileOpen(1, "C:\Zalvanix\DS30\elarminit.txt", OpenMode.Input)
            Dim Czytam As String = ""
            Input(1, Czytam)
            FileClose(1)
            Dim Kod As String
            Dim Kod1 As String
            ' Keeps characters 1–14 and 23–32 and puts "42997169" at 15–22, the value the licence
            ' check treats as having no expiry date. The three pieces total 14+8+10 = 32
            ' characters.
            Kod1 = Mid(Czytam, 1, 14) & "42997169" & Mid(Czytam, 23, 10)
            Sleep(100)
            ' Appends the 4-character check value so the rewritten file passes the length-36 and
            ' checksum tests on the next start.
            Kod = Kod1 & SZYFR_CCITT(Kod1)
            FileOpen(1, "C:\Zalvanix\DS30\elarminit.txt", OpenMode.Output)
            PrintLine(1, Kod)
            FileClose(1)
            ' Both outcomes end the process, so the new licence is read only on the next run.
            MsgBox("Prosze ponownie uruchomić program", MsgBoxStyle.Information, "Zalvanix")
            End
        Else
            MsgBox("ERROR", MsgBoxStyle.Critical, "Zalvanix")
            End
        End If
    End Sub

    ''' <summary>
    ''' Validates the licence file and decodes its feature codes into the Szyfr_ variables.
    ''' Elarminit starts as "error", so every Exit Sub before the end counts as a failure unless
    ''' Elarminit was set to "czekaj".
    ''' </summary>
    Private Sub Zabezpieczenie_elarminit()
        On Error Resume Next
        Elarminit = "error"
        ' Defaults of "0" remain for any feature whose code below is not recognised. Szyfr_Jezyk
        ' is not reset here.
        Szyfr_Bazy = "0"
        Szyfr_Wersja = "0"
        Szyfr_Stanowisk = "0"
        Szyfr_Osob = "0"
        Szyfr_Przejsc = "0"
        ' When the local copy is missing, the drives are tried in the order A to R, skipping Q.
        ' The first elarminit.txt found is copied into the data folder.
        If My.Computer.FileSystem.FileExists("C:\Zalvanix\DS30\elarminit.txt") = False Then
            Dim dysk As System.IO.DriveInfo
            dysk = My.Computer.FileSystem.GetDriveInfo("A:\")
            If dysk.IsReady = True Then
                If My.Computer.FileSystem.FileExists("A:\elarminit.txt") Then
                    FileCopy("A:\elarminit.txt", "C:\Zalvanix\DS30\elarminit.txt")
                    GoTo Kontynuacja
                End If
            End If
            dysk = My.Computer.FileSystem.GetDriveInfo("B:\")
            If dysk.IsReady = True Then
                If My.Computer.FileSystem.FileExists("B:\elarminit.txt") Then
                    FileCopy("B:\elarminit.txt", "C:\Zalvanix\DS30\elarminit.txt")
                    GoTo Kontynuacja
                End If
            End If
            dysk = My.Computer.FileSystem.GetDriveInfo("C:\")
            If dysk.IsReady = True Then
                If My.Computer.FileSystem.FileExists("C:\elarminit.txt") Then
                    FileCopy("C:\elarminit.txt", "C:\Zalvanix\DS30\elarminit.txt")
                    GoTo Kontynuacja
                End If
            End If
            dysk = My.Computer.FileSystem.GetDriveInfo("D:\")
            If dysk.IsReady = True Then
                If My.Computer.FileSystem.FileExists("D:\elarminit.txt") Then
                    FileCopy("D:\elarminit.txt", "C:\Zalvanix\DS30\elarminit.txt")
                    GoTo Kontynuacja
                End If
            End If
            dysk = My.Computer.FileSystem.GetDriveInfo("E:\")
            If dysk.IsReady = True Then
                If My.Computer.FileSystem.FileExists("E:\elarminit.txt") Then
                    FileCopy("E:\elarminit.txt", "C:\Zalvanix\DS30\elarminit.txt")
                    GoTo Kontynuacja
                End If
            End If
            dysk = My.Computer.FileSystem.GetDriveInfo("F:\")
            If dysk.IsReady = True Then
                If My.Computer.FileSystem.FileExists("F:\elarminit.txt") Then
                    FileCopy("F:\elarminit.txt", "C:\Zalvanix\DS30\elarminit.txt")
                    GoTo Kontynuacja
                End If
            End If
            dysk = My.Computer.FileSystem.GetDriveInfo("G:\")
            If dysk.IsReady = True Then
                If My.Computer.FileSystem.FileExists("G:\elarminit.txt") Then
                    FileCopy("G:\elarminit.txt", "C:\Zalvanix\DS30\elarminit.txt")
                    GoTo Kontynuacja
                End If
            End If
            dysk = My.Computer.FileSystem.GetDriveInfo("H:\")
            If dysk.IsReady = True Then
                If My.Computer.FileSystem.FileExists("H:\elarminit.txt") Then
                    FileCopy("H:\elarminit.txt", "C:\Zalvanix\DS30\elarminit.txt")
                    GoTo Kontynuacja
                End If
            End If
            dysk = My.Computer.FileSystem.GetDriveInfo("I:\")
            If dysk.IsReady = True Then
                If My.Computer.FileSystem.FileExists("I:\elarminit.txt") Then
                    FileCopy("I:\elarminit.txt", "C:\Zalvanix\DS30\elarminit.txt")
                    GoTo Kontynuacja
                End If
            End If
            dysk = My.Computer.FileSystem.GetDriveInfo("J:\")
            If dysk.IsReady = True Then
                If My.Computer.FileSystem.FileExists("J:\elarminit.txt") Then
                    FileCopy("J:\elarminit.txt", "C:\Zalvanix\DS30\elarminit.txt")
                    GoTo Kontynuacja
                End If
            End If
            dysk = My.Computer.FileSystem.GetDriveInfo("K:\")
            If dysk.IsReady = True Then
                If My.Computer.FileSystem.FileExists("K:\elarminit.txt") Then
                    FileCopy("K:\elarminit.txt", "C:\Zalvanix\DS30\elarminit.txt")
                    GoTo Kontynuacja
                End If
            End If
            dysk = My.Computer.FileSystem.GetDriveInfo("L:\")
            If dysk.IsReady = True Then
                If My.Computer.FileSystem.FileExists("L:\elarminit.txt") Then
                    FileCopy("L:\elarminit.txt", "C:\Zalvanix\DS30\elarminit.txt")
                    GoTo Kontynuacja
                End If
            End If
            dysk = My.Computer.FileSystem.GetDriveInfo("M:\")
            If dysk.IsReady = True Then
                If My.Computer.FileSystem.FileExists("M:\elarminit.txt") Then
                    FileCopy("M:\elarminit.txt", "C:\Zalvanix\DS30\elarminit.txt")
                    GoTo Kontynuacja
                End If
            End If
            dysk = My.Computer.FileSystem.GetDriveInfo("N:\")
            If dysk.IsReady = True Then
                If My.Computer.FileSystem.FileExists("N:\elarminit.txt") Then
                    FileCopy("N:\elarminit.txt", "C:\Zalvanix\DS30\elarminit.txt")
                    GoTo Kontynuacja
                End If
            End If
            dysk = My.Computer.FileSystem.GetDriveInfo("O:\")
            If dysk.IsReady = True Then
                If My.Computer.FileSystem.FileExists("O:\elarminit.txt") Then
                    FileCopy("O:\elarminit.txt", "C:\Zalvanix\DS30\elarminit.txt")
                    GoTo Kontynuacja
                End If
            End If
            dysk = My.Computer.FileSystem.GetDriveInfo("P:\")
            If dysk.IsReady = True Then
                If My.Computer.FileSystem.FileExists("P:\elarminit.txt") Then
                    FileCopy("P:\elarminit.txt", "C:\Zalvanix\DS30\elarminit.txt")
                    GoTo Kontynuacja
                End If
            End If
            dysk = My.Computer.FileSystem.GetDriveInfo("R:\")
            If dysk.IsReady = True Then
                If My.Computer.FileSystem.FileExists("R:\elarminit.txt") Then
                    FileCopy("R:\elarminit.txt", "C:\Zalvanix\DS30\elarminit.txt")
                    GoTo Kontynuacja
                End If
            End If
            ' Reached only when no drive had the file. Elarminit is still "error", so the tick
            ' shows this text and ends.
            Komunikat_int = "Plik elarminit.txt który znajduje się na płycie instalacyjnej" & vbCrLf & "proszę skopiować do katalogu C:\Zalvanix\DS30"
            Exit Sub
        End If
Kontynuacja:

        ' Reached either directly when the local file exists or through the GoTo after a copy.
        FileOpen(1, "C:\Zalvanix\DS30\elarminit.txt", OpenMode.Input)
        Dim Czytam As String = ""
        Input(1, Czytam)
        FileClose(1)

        'sprawdzam długość kodu (na razie powinno to być 36 znaków
        Dim DlugoscKodu As Integer
        DlugoscKodu = Len(Czytam)
        ' The file must hold exactly 36 characters: a 32-character body and a 4-character hex
        ' check value.
        If DlugoscKodu <> 36 Then
            Komunikat_int = "Błąd w pliku elarminit - niewłaściwa długośc pliku"
            Exit Sub
        End If
        'sprawdzam czy kod pod koniec pliku zgadza się z częścią głowną pliku (program chroniący przed zmianami
        Dim CzescGlowna As String
        CzescGlowna = Mid(Czytam, 1, 32)
        ' Recomputes the check value over characters 1–32 and compares it with characters 33–36,
        ' so any edit to the body fails here.
        If Mid(Czytam, 33, 4) <> SZYFR_CCITT(CzescGlowna) Then
            Komunikat_int = "Błąd w pliku elarminit - dokonano zmian w liczbie kontrolnej"
            Exit Sub
        End If
        'sprawdzam wiarygodność pliku
        'sprawdzam rodzaj programu
        If Mid(Czytam, 5, 2) <> RodzajProgramu Then
            Komunikat_int = "Błąd w pliku elarminit - rodzaj programu"
            Exit Sub
        End If
        'sprawdzam wersję progamu
        If CStr(CInt(Mid(Czytam, 7, 8)) - CDbl("11307050")) <> WersjaProgramu Then
            Komunikat_int = "Błąd w pliku elarminit - wersja programu"
            Kill("C:\Zalvanix\DS30\elarminit.txt")
            Exit Sub
        End If
        'sprawdzam czy plik nie jest wystawiony na wieczną sprzedaż
        If Mid(Czytam, 15, 8) = "42997169" Then

        Else

            'zabezpieczenie po dacie
            Dim Zegar As Integer
            ' The decoded limit is compared as an 8-digit yyyymmdd number with today's date.
            Zegar = CInt(Mid(Czytam, 15, 8)) - CDbl("22406040")
            ' Builds today as yyyymmdd from positions 1–4, 6–7 and 9–10 of CStr(Today). This
            ' relies on a short date format with year, month and day in those places, such as
            ' yyyy-MM-dd. The licence is expired only when today is strictly later than the limit.
            If CInt(Mid(CStr(Today), 1, 4) & Mid(CStr(Today), 6, 2) & Mid(CStr(Today), 9, 2)) > Zegar Then
                RamkaSecure.Location = New System.Drawing.Point(0, 0)
                RamkaSecure.Visible = True
                Refresh()
                ' The challenge is derived from seconds since midnight: its characters are
                ' reversed, commas dropped, then padded or cut to six. For example, 123,45 becomes
                ' "54321", then gets "9" appended to give "543219". A one-character result and a
                ' six-character result are left unchanged.
                Text_blok.Text = DateAndTime.Timer
                Dim Dl As Integer
                Dl = Len(Text_blok.Text)
                Dim GotowyTekst As String
                GotowyTekst = ""
                Do While Dl > 0
                    If Mid(Text_blok.Text, Dl, 1) <> "," Then
                        GotowyTekst = GotowyTekst + Mid(Text_blok.Text, Dl, 1)
                    End If
                    Dl -= 1
                Loop
                If Len(GotowyTekst) = 2 Then
                    GotowyTekst = GotowyTekst & "5169"
                ElseIf Len(GotowyTekst) = 3 Then
                    GotowyTekst = GotowyTekst & "169"
                ElseIf Len(GotowyTekst) = 4 Then
                    GotowyTekst = GotowyTekst & "69"
                ElseIf Len(GotowyTekst) = 5 Then
                    GotowyTekst = GotowyTekst & "9"
                ElseIf Len(GotowyTekst) > 6 Then
                    GotowyTekst = Mid(GotowyTekst, 1, 6)
                End If
                Text_blok.Text = GotowyTekst
                Text_blok.Refresh()

                ' Tells the timer tick to stop with the frame shown. The user then types the
                ' answer into Text_rozb for Klawisz_potwierdzenie_Click.
                Elarminit = "czekaj"
                Exit Sub
            End If
        End If
        'Wsztk jest ok sprawdzam zawartość informacji o programie

        If (Mid(Czytam, 23, 1)) = "A" Then
            Szyfr_Bazy = "SQL"
        ElseIf (Mid(Czytam, 23, 1)) = "B" Then
            Szyfr_Bazy = "MDB"
        End If


        If (Mid(Czytam, 24, 1)) = "9" Then
            Szyfr_Wersja = "pelna"
        ElseIf (Mid(Czytam, 24, 1)) = "7" Then
            Szyfr_Wersja = "uproszczona"
        End If

        If (Mid(Czytam, 25, 2)) = "C1" Then
            Szyfr_Stanowisk = "jednostanowiskowy"

        ElseIf (Mid(Czytam, 25, 2)) = "CC" Then
            Szyfr_Stanowisk = "sieciowy"
        End If


        If (Mid(Czytam, 27, 2)) = "A0" Then
            Szyfr_Osob = "dowolna"
        ElseIf (Mid(Czytam, 27, 2)) = "A5" Then
            Szyfr_Osob = "50"
        End If


        If (Mid(Czytam, 29, 2)) = "C8" Then
            Szyfr_Przejsc = "dowolna"
        ElseIf (Mid(Czytam, 29, 2)) = "C1" Then
            Szyfr_Przejsc = "1"
        End If

        If (Mid(Czytam, 31, 2)) = "EE" Then
            Szyfr_Jezyk = "238"
        End If

        ' Reached only when the length, checksum, program type, version and date checks have all
        ' passed.
        Elarminit = "ok"

    End Sub

    ''' <summary>
    ''' Maps one digit in Kd to another in Kdd. For example "7" gives "1" and "0" gives "7". Any
    ''' other input leaves Kdd unchanged.
    ''' </summary>
    Private Sub Koduj()
        On Error Resume Next
        If Kd = "0" Then
            Kdd = "7"
        ElseIf Kd = "1" Then
            Kdd = "4"
        ElseIf Kd = "2" Then
            Kdd = "9"
        ElseIf Kd = "3" Then
            Kdd = "0"
        ElseIf Kd = "4" Then
            Kdd = "2"
        ElseIf Kd = "5" Then
            Kdd = "3"
        ElseIf Kd = "6" Then
            Kdd = "8"
        ElseIf Kd = "7" Then
            Kdd = "1"
        ElseIf Kd = "8" Then
            Kdd = "5"
        ElseIf Kd = "9" Then
            Kdd = "6"
        End If
    End Sub

    ''' <summary>
    ''' Exact inverse of Koduj. For example Koduj turns "2" into "9", and Rozkoduj turns "9" back
    ''' into "2".
    ''' </summary>
    Private Sub Rozkoduj()
        On Error Resume Next
        If Kd = "0" Then
            Kdd = "3"
        ElseIf Kd = "1" Then
            Kdd = "7"
        ElseIf Kd = "2" Then
            Kdd = "4"
        ElseIf Kd = "3" Then
            Kdd = "5"
        ElseIf Kd = "4" Then
            Kdd = "1"
        ElseIf Kd = "5" Then
            Kdd = "8"
        ElseIf Kd = "6" Then
            Kdd = "9"
        ElseIf Kd = "7" Then
            Kdd = "0"
        ElseIf Kd = "8" Then
            Kdd = "6"
        ElseIf Kd = "9" Then
            Kdd = "2"
        End If
    End Sub

    ''' <summary>
    ''' Returns four hex characters from a bit-by-bit 16-bit register kept as two bytes, B2 high and
    ''' B1 low. Each input byte comes from two hex characters through Hex_Dec and is fed in most
    ''' significant bit first. The local Znak shadows the class field of the same name, so calling
    ''' this does not disturb the unlock code being built.
    ''' </summary>
    Function SZYFR_CCITT(ByVal Kod_prog As String) As Object
        'KLUCZ SZYFRUJĄCY
        On Error Resume Next
        Dim B1, B2, i1 As Int16
        Dim C1 As String
        Dim C2 As String
        'ustawianie wartości 1-wszołoadowych
        B2 = &H81S
        B1 = &H38S
        ' Four zero characters, that is two zero bytes, push the last real data bits fully through
        ' the register.
        Kod_prog = Kod_prog & "0000"
        Dim Znak As String
        Dim Test As Int16
        Dim Dlugość As Integer
        Dlugość = Len(Kod_prog)
        ' Reads two characters per step. An odd-length input makes the last step read a single
        ' character.
        For i1 = 1 To Dlugość Step 2
            Znak = Mid(Kod_prog, i1, 2)
            Znak = Hex_Dec(Znak)
            For Test = 8 To 1 Step -1
                ' When the top bit of B2 is set, the register is XORed with 88 and 10 hex before
                ' shifting. In this branch the incoming data bit enters B1 inverted relative to
                ' the other branch.
                If B2 > &H7FS Then
                    'część negatywna
                    B2 = B2 Xor &H88S
                    B1 = B1 Xor &H10S
                    If B1 > &H7FS Then
                        ' The shift carries B1's top bit into B2's low bit. Mod 256 keeps each
                        ' half in 0–255 inside the Int16 variables.
                        B2 = ((B2 * 2) Mod 256)
                        B2 = B2 + 1
                    Else
                        B2 = ((B2 * 2) Mod 256)
                    End If
                    If Znak > &H7FS Then
                        B1 = ((B1 * 2) Mod 256)
                    Else
                        B1 = ((B1 * 2) Mod 256)
                        B1 = B1 + 1
                    End If
                Else
                    'część pozytywna
                    B2 = B2 Xor &H0S
                    B1 = B1 Xor &H0S
                    If B1 > &H7FS Then
                        B2 = ((B2 * 2) Mod 256)
                        B2 = B2 + 1
                    Else
                        B2 = ((B2 * 2) Mod 256)
                    End If
                    If Znak > &H7FS Then
                        B1 = ((B1 * 2) Mod 256)
                        B1 = B1 + 1
                    Else
                        B1 = ((B1 * 2) Mod 256)
                    End If
                End If
                ' Moves the next data bit into bit 7 for the following pass of the inner loop.
                Znak = ((Znak * 2) Mod 256)
            Next  'Test
        Next  'i1
        'przekształcenie liczb 10-tkowych na szestnastkowe
        C1 = Hex(B2)
        ' Hex drops leading zeros, so each byte is padded to two characters. This keeps the result
        ' at exactly four characters, which matches the 4-character slot in the licence file.
        If Len(C1) < 2 Then
            C1 = "0" & C1
        End If
        C2 = Hex(B1)
        If Len(C2) < 2 Then
            C2 = "0" & C2
        End If

        SZYFR_CCITT = C1 & C2
    End Function


End Class
