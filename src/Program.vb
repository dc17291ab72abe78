' Declares a Windows Forms window whose controls include two serial ports, several timers, a data
' grid with four text columns, a print document with its print dialog, and a set of buttons and
' text boxes. All controls are declared WithEvents, so handler methods can bind to them with
' Handles clauses. Alongside them, form-level integer, Int16 and string fields keep state between
' event handlers for the life of the form. The constructor builds the controls, Sleep wraps
' Thread.Sleep, and Dispose releases the component container before the base form.
Imports System.Threading

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Program
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Pionowa1 As System.Windows.Forms.Button
    Friend WithEvents Pionowa As System.Windows.Forms.Button
    ''' <summary>
    ''' As a WithEvents SerialPort, this field's DataReceived event can be handled by a method of
    ''' this form; that event is raised on a thread other than the UI thread.
    ''' </summary>
    Friend WithEvents SerialPort1 As System.IO.Ports.SerialPort
    Friend WithEvents TimerPort As System.Windows.Forms.Timer
    Friend WithEvents cboPort As System.Windows.Forms.ComboBox
    Friend WithEvents Klawisz_Polacz As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Typ_Urzadzenia As System.Windows.Forms.TextBox
    Friend WithEvents Klawisz_Ustaw_czas As System.Windows.Forms.Button
    Friend WithEvents Timer_kasowanie_kart As System.Windows.Forms.Timer
    Friend WithEvents TabelaZa As System.Windows.Forms.DataGridView
    Friend WithEvents PrintDocumentTabela As System.Drawing.Printing.PrintDocument
    Friend WithEvents PrintDialogTabela As System.Windows.Forms.PrintDialog
    Friend WithEvents SerialPort2 As System.IO.Ports.SerialPort
    Friend WithEvents Klawisz_Zapisz As System.Windows.Forms.Button
    Friend WithEvents Timer_otwieranie_formy As System.Windows.Forms.Timer
    Friend WithEvents Klawisz_Edycja As System.Windows.Forms.Button
    Friend WithEvents Klawisz_Wpisz_karty As System.Windows.Forms.Button
    Friend WithEvents Klawisz_Sprawdz_karte As System.Windows.Forms.Button
    Friend WithEvents Klawisz_Nowa_pozycja As System.Windows.Forms.Button
    Friend WithEvents edycjaKarta As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents edycjaNazwisko As System.Windows.Forms.TextBox
    Friend WithEvents Ramka_edycja As System.Windows.Forms.GroupBox
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Klawisz_Zrezygnuj As System.Windows.Forms.Button
    Friend WithEvents edycjaKod As System.Windows.Forms.TextBox
    Friend WithEvents Klawisz_Czytaj_zdarzenia As System.Windows.Forms.Button
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents DoOdczytania As System.Windows.Forms.TextBox
    Friend WithEvents Odczytanych As System.Windows.Forms.TextBox
    Friend WithEvents txtRekord As System.Windows.Forms.TextBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents Lp As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Nazwisko As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents NumKarty As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Autonum As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Klawisz_Czytaj As System.Windows.Forms.Button

    ''' <summary>
    ''' These are plain form members, so each keeps its value across events; integers without an
    ''' initializer start at 0 and strings at Nothing.
    ''' </summary>
    Dim S1 As Integer ' Stan czytnika
    Dim S2 As Integer
    Dim S3 As Integer
    Dim S4 As Integer
    Dim S5 As Integer
    Dim S6 As Integer
    Dim S7 As Integer ' Stan czytnika 7
    Dim S8 As Integer ' Stan czytnika 8

    Dim S9 As Integer ' Stan czytnika
    Dim S10 As Integer
    Dim S11 As Integer
    Dim S12 As Integer
    Dim S13 As Integer
    Dim S14 As Integer
    Dim S15 As Integer ' Stan czytnika 15
    Dim S16 As Integer ' Stan czytnika 16

    Dim Od1A As String ' Stan czytnika
    Dim Od2A As String
    Dim Od3A As String
    Dim Od4A As String
    Dim Od5A As String
    Dim Od6A As String
    Dim Od7A As String ' Stan czytnika 7
    Dim Od8A As String ' Stan czytnika 8

    Dim Od9A As String ' Stan czytnika
    Dim Od10A As String
    Dim Od11A As String
    Dim Od12A As String
    Dim Od13A As String
    Dim Od14A As String
    Dim Od15A As String
    Dim Od16A As String
    Dim Od17A As String
    Dim Od18A As String

    Dim Od1 As Integer ' Stan czytnika
    Dim Od2 As Integer
    Dim Od3 As Integer
    Dim Od4 As Integer
    Dim Od5 As Integer
    Dim Od6 As Integer
    Dim Od7 As Integer ' Stan czytnika 7
    Dim Od8 As Integer ' Stan czytnika 8

    Dim Od9 As Integer ' Stan czytnika
    Dim Od10 As Integer
    Dim Od11 As Integer
    Dim Od12 As Integer
    Dim Od13 As Integer
    Dim Od14 As Integer
    Dim Od15 As Integer
    Dim Od16 As Integer
    Dim Od17 As Integer
    Dim Od18 As Integer


    Dim AdresBR As String
    Dim TransmBR As String
    Dim NazwaBR As String
    Dim StatusBR As String
    Dim TypBR As String

    ''' <summary>
    ''' Int16 holds -32768 to 32767, so assigning a larger value, such as 40000, raises an
    ''' OverflowException.
    ''' </summary>
    Dim Par_Prz As Int16 ' Czas dzialania Przekaznikow otwarcia
    Dim Par_Max As Int16 ' Zakres odliczania czasu przekaznikow
    Dim Par_Rez As Int16
    Dim Par_Prg As Int16 ' Programowanie linii A - kody odblokowania
    Dim Par_Blo As Int16 ' Programowanie linii B - kody blokowania 
    Dim Par_Baj As Int16 ' Programowanie linii C - kody awaryjnego otwarcia

    ''' <summary>
    ''' The string "0" is converted to the Integer 0 when the form is created, which compiles only
    ''' with Option Strict Off.
    ''' </summary>
    Dim Ktora As Integer = "0" ' rezerwacja wartosci zmiennej

    ''' <summary>
    ''' PortUSB starts as "1", while PortCz and Port start as Nothing, so reading Port before it is
    ''' assigned yields Nothing rather than an empty string.
    ''' </summary>
    Dim PortUSB As String = "1"
    Dim PortCz As String
    Dim Port As String ' Istotna zmienna - wybrany port

    Dim CRC As Int16
    Dim CRC_H As Int16
    Dim CRC_L As Int16
    Dim Rok As String
    Dim Miesiac As String
    Dim Dzien As String
    Dim Godz As String
    Dim Min As String
    Dim Data_akt As String
    Dim Czas_akt As String
    Dim Rok_zegara As Integer
    Dim Mies_zegara As Integer
    Dim Dzien_zegara As Integer
    Dim Godz_zegara As Integer
    Dim Min_zegara As Integer
    Dim CzasStart As Integer
    Dim Polecenie As String
    Dim Przyszlo_LAN As String


    ''' <summary>
    ''' Unlike most fields above, these start as empty strings, so string operations on them work
    ''' before any assignment; Scieszka_do_XLS has no initializer and starts as Nothing.
    ''' </summary>
    Dim Karta As String = ""
    Dim Jaka_czynnosc As String = ""

    Dim Uprawnienia As String = ""
    Dim AdrLO As String = ""
    Dim AdrHI As String = ""
    Dim Koniec As String = ""
    Dim Dana As String = ""
    Dim Pytanie As String = ""
    Dim Odpow As String = ""
    Dim Scieszka_do_XLS As String
    Dim DataDzisiejsza As String = ""
    Dim Adres_HI As String = ""
    Dim Adres_LO As String = ""
    Dim KartaX As String = ""

    ''' <summary>
    ''' Blocks the calling thread for the given number of milliseconds. Called from an event handler
    ''' on the UI thread, it stops the form from repainting and responding until it returns.
    ''' </summary>
    Private Sub Sleep(ByVal dwMilliseconds As Integer)
        Thread.Sleep(dwMilliseconds)
    End Sub

    ''' <summary>
    ''' InitializeComponent must run first because it creates the controls held in the WithEvents
    ''' fields; Handles-bound handlers attach as each field is assigned.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes sure the base form is disposed even if disposing the component
        ' container throws.
        Try
            ' When disposing is False, the call comes from finalization, so managed components are
            ' left alone; components is also skipped when it is Nothing.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
