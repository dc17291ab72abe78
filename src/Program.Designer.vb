Partial Class Program
    Inherits System.Windows.Forms.Form

    'UWAGA: następująca procedura jest wymagana przez Projektanta formularzy systemu Windows.
    'Możesz to modyfikować, używając Projektanta formularzy systemu Windows.  
    'Nie należy modyfikować za pomocą edytora kodu.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Me.Fr_klawisze = New System.Windows.Forms.GroupBox
        Me.Klawisz_Edycja = New System.Windows.Forms.Button
        Me.Klawisz_Wpisz_karty = New System.Windows.Forms.Button
        Me.Klawisz_Koniec = New System.Windows.Forms.Button
        Me.Klawisz_Nowa_pozycja = New System.Windows.Forms.Button
        Me.Klawisz_Sprawdz_karte = New System.Windows.Forms.Button
        Me.edycjaKod = New System.Windows.Forms.TextBox
        Me.cboPort = New System.Windows.Forms.ComboBox
        Me.Tasma = New System.Windows.Forms.ProgressBar
        Me.Button2 = New System.Windows.Forms.Button
        Me.Pionowa1 = New System.Windows.Forms.Button
        Me.Pionowa = New System.Windows.Forms.Button
        Me.SerialPort1 = New System.IO.Ports.SerialPort(Me.components)
        Me.TimerPort = New System.Windows.Forms.Timer(Me.components)
        Me.Klawisz_Polacz = New System.Windows.Forms.Button
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.Klawisz_Ustaw_czas = New System.Windows.Forms.Button
        Me.Typ_Urzadzenia = New System.Windows.Forms.TextBox
        Me.Timer_kasowanie_kart = New System.Windows.Forms.Timer(Me.components)
        Me.TabelaZa = New System.Windows.Forms.DataGridView
        Me.Lp = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.Nazwisko = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.NumKarty = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.Autonum = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.PrintDocumentTabela = New System.Drawing.Printing.PrintDocument
        Me.PrintDialogTabela = New System.Windows.Forms.PrintDialog
        Me.SerialPort2 = New System.IO.Ports.SerialPort(Me.components)
        Me.Klawisz_Zapisz = New System.Windows.Forms.Button
        Me.Timer_otwieranie_formy = New System.Windows.Forms.Timer(Me.components)
        Me.edycjaKarta = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.edycjaNazwisko = New System.Windows.Forms.TextBox
        Me.Ramka_edycja = New System.Windows.Forms.GroupBox
        Me.Klawisz_Czytaj = New System.Windows.Forms.Button
        Me.Klawisz_Zrezygnuj = New System.Windows.Forms.Button
        Me.Label18 = New System.Windows.Forms.Label
        Me.Klawisz_Czytaj_zdarzenia = New System.Windows.Forms.Button
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.DoOdczytania = New System.Windows.Forms.TextBox
        Me.Odczytanych = New System.Windows.Forms.TextBox
        Me.txtRekord = New System.Windows.Forms.TextBox
        Me.Button1 = New System.Windows.Forms.Button
        Me.Button3 = New System.Windows.Forms.Button
        Me.Button4 = New System.Windows.Forms.Button
        Me.Fr_klawisze.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        CType(Me.TabelaZa, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Ramka_edycja.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Fr_klawisze
        '
        Me.Fr_klawisze.Controls.Add(Me.Klawisz_Edycja)
        Me.Fr_klawisze.Controls.Add(Me.Klawisz_Wpisz_karty)
        Me.Fr_klawisze.Controls.Add(Me.Klawisz_Koniec)
        Me.Fr_klawisze.Controls.Add(Me.Klawisz_Nowa_pozycja)
        Me.Fr_klawisze.Controls.Add(Me.Klawisz_Sprawdz_karte)
        Me.Fr_klawisze.Controls.Add(Me.edycjaKod)
        Me.Fr_klawisze.Controls.Add(Me.cboPort)
        Me.Fr_klawisze.Location = New System.Drawing.Point(257, 0)
        Me.Fr_klawisze.Name = "Fr_klawisze"
        Me.Fr_klawisze.Size = New System.Drawing.Size(540, 60)
        Me.Fr_klawisze.TabIndex = 200
        Me.Fr_klawisze.TabStop = False
        '
        'Klawisz_Edycja
        '
        Me.Klawisz_Edycja.Location = New System.Drawing.Point(113, 13)
        Me.Klawisz_Edycja.Name = "Klawisz_Edycja"
        Me.Klawisz_Edycja.Size = New System.Drawing.Size(100, 30)
        Me.Klawisz_Edycja.TabIndex = 26
        Me.Klawisz_Edycja.Text = "Edycja"
        Me.Klawisz_Edycja.UseVisualStyleBackColor = True
        '
        'Klawisz_Wpisz_karty
        '
        Me.Klawisz_Wpisz_karty.Location = New System.Drawing.Point(323, 13)
        Me.Klawisz_Wpisz_karty.Name = "Klawisz_Wpisz_karty"
        Me.Klawisz_Wpisz_karty.Size = New System.Drawing.Size(100, 30)
        Me.Klawisz_Wpisz_karty.TabIndex = 21
        Me.Klawisz_Wpisz_karty.Text = "Wpisz karty"
        Me.Klawisz_Wpisz_karty.UseVisualStyleBackColor = True
        '
        'Klawisz_Koniec
        '
        Me.Klawisz_Koniec.Location = New System.Drawing.Point(429, 12)
        Me.Klawisz_Koniec.Name = "Klawisz_Koniec"
        Me.Klawisz_Koniec.Size = New System.Drawing.Size(100, 30)
        Me.Klawisz_Koniec.TabIndex = 60
        Me.Klawisz_Koniec.Text = "Koniec"
        Me.Klawisz_Koniec.UseVisualStyleBackColor = True
        '
        'Klawisz_Nowa_pozycja
        '
        Me.Klawisz_Nowa_pozycja.Location = New System.Drawing.Point(8, 13)
        Me.Klawisz_Nowa_pozycja.Name = "Klawisz_Nowa_pozycja"
        Me.Klawisz_Nowa_pozycja.Size = New System.Drawing.Size(100, 30)
        Me.Klawisz_Nowa_pozycja.TabIndex = 18
        Me.Klawisz_Nowa_pozycja.Text = "Nowa pozycja"
        Me.Klawisz_Nowa_pozycja.UseVisualStyleBackColor = True
        '
        'Klawisz_Sprawdz_karte
        '
        Me.Klawisz_Sprawdz_karte.Location = New System.Drawing.Point(218, 13)
        Me.Klawisz_Sprawdz_karte.Name = "Klawisz_Sprawdz_karte"
        Me.Klawisz_Sprawdz_karte.Size = New System.Drawing.Size(100, 30)
        Me.Klawisz_Sprawdz_karte.TabIndex = 20
        Me.Klawisz_Sprawdz_karte.Text = "Sprawdź kartę"
        Me.Klawisz_Sprawdz_karte.UseVisualStyleBackColor = True
        '
        'edycjaKod
        '
        Me.edycjaKod.BackColor = System.Drawing.SystemColors.Window
        Me.edycjaKod.Location = New System.Drawing.Point(487, 19)
        Me.edycjaKod.MaxLength = 8
        Me.edycjaKod.Name = "edycjaKod"
        Me.edycjaKod.ReadOnly = True
        Me.edycjaKod.Size = New System.Drawing.Size(42, 20)
        Me.edycjaKod.TabIndex = 155
        Me.edycjaKod.Visible = False
        '
        'cboPort
        '
        Me.cboPort.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboPort.FormattingEnabled = True
        Me.cboPort.Location = New System.Drawing.Point(449, 18)
        Me.cboPort.Name = "cboPort"
        Me.cboPort.Size = New System.Drawing.Size(32, 21)
        Me.cboPort.TabIndex = 68
        Me.cboPort.Visible = False
        '
        'Tasma
        '
        Me.Tasma.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Tasma.Location = New System.Drawing.Point(256, 66)
        Me.Tasma.Name = "Tasma"
        Me.Tasma.Size = New System.Drawing.Size(540, 18)
        Me.Tasma.TabIndex = 201
        '
        'Button2
        '
        Me.Button2.Enabled = False
        Me.Button2.Location = New System.Drawing.Point(0, 765)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(1024, 41)
        Me.Button2.TabIndex = 206
        Me.Button2.Text = "0; 765"
        Me.Button2.UseVisualStyleBackColor = True
        Me.Button2.Visible = False
        '
        'Pionowa1
        '
        Me.Pionowa1.Enabled = False
        Me.Pionowa1.Location = New System.Drawing.Point(1022, 710)
        Me.Pionowa1.Name = "Pionowa1"
        Me.Pionowa1.Size = New System.Drawing.Size(58, 96)
        Me.Pionowa1.TabIndex = 205
        Me.Pionowa1.Text = "1022 ;710"
        Me.Pionowa1.UseVisualStyleBackColor = True
        Me.Pionowa1.Visible = False
        '
        'Pionowa
        '
        Me.Pionowa.Enabled = False
        Me.Pionowa.Location = New System.Drawing.Point(1022, 0)
        Me.Pionowa.Name = "Pionowa"
        Me.Pionowa.Size = New System.Drawing.Size(58, 807)
        Me.Pionowa.TabIndex = 204
        Me.Pionowa.Text = "1022; 0"
        Me.Pionowa.UseVisualStyleBackColor = True
        Me.Pionowa.Visible = False
        '
        'TimerPort
        '
        Me.TimerPort.Enabled = True
        Me.TimerPort.Interval = 1000
        '
        'Klawisz_Polacz
        '
        Me.Klawisz_Polacz.Location = New System.Drawing.Point(5, 13)
        Me.Klawisz_Polacz.Name = "Klawisz_Polacz"
        Me.Klawisz_Polacz.Size = New System.Drawing.Size(135, 30)
        Me.Klawisz_Polacz.TabIndex = 216
        Me.Klawisz_Polacz.Text = "Połącz z urządzeniem"
        Me.Klawisz_Polacz.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Klawisz_Ustaw_czas)
        Me.GroupBox1.Controls.Add(Me.Typ_Urzadzenia)
        Me.GroupBox1.Controls.Add(Me.Klawisz_Polacz)
        Me.GroupBox1.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(252, 80)
        Me.GroupBox1.TabIndex = 217
        Me.GroupBox1.TabStop = False
        '
        'Klawisz_Ustaw_czas
        '
        Me.Klawisz_Ustaw_czas.Location = New System.Drawing.Point(146, 13)
        Me.Klawisz_Ustaw_czas.Name = "Klawisz_Ustaw_czas"
        Me.Klawisz_Ustaw_czas.Size = New System.Drawing.Size(100, 30)
        Me.Klawisz_Ustaw_czas.TabIndex = 222
        Me.Klawisz_Ustaw_czas.Text = "Ustaw czas"
        Me.Klawisz_Ustaw_czas.UseVisualStyleBackColor = True
        '
        'Typ_Urzadzenia
        '
        Me.Typ_Urzadzenia.Enabled = False
        Me.Typ_Urzadzenia.Location = New System.Drawing.Point(3, 51)
        Me.Typ_Urzadzenia.Name = "Typ_Urzadzenia"
        Me.Typ_Urzadzenia.Size = New System.Drawing.Size(244, 20)
        Me.Typ_Urzadzenia.TabIndex = 218
        Me.Typ_Urzadzenia.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Timer_kasowanie_kart
        '
        Me.Timer_kasowanie_kart.Interval = 1000
        '
        'TabelaZa
        '
        Me.TabelaZa.AllowUserToAddRows = False
        Me.TabelaZa.AllowUserToDeleteRows = False
        Me.TabelaZa.AllowUserToResizeColumns = False
        Me.TabelaZa.AllowUserToResizeRows = False
        Me.TabelaZa.BackgroundColor = System.Drawing.SystemColors.Control
        Me.TabelaZa.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.TabelaZa.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.TabelaZa.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.TabelaZa.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Lp, Me.Nazwisko, Me.NumKarty, Me.Autonum})
        Me.TabelaZa.Location = New System.Drawing.Point(0, 91)
        Me.TabelaZa.MultiSelect = False
        Me.TabelaZa.Name = "TabelaZa"
        Me.TabelaZa.ReadOnly = True
        Me.TabelaZa.RowHeadersVisible = False
        Me.TabelaZa.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.Color.White
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.Color.Black
        Me.TabelaZa.RowsDefaultCellStyle = DataGridViewCellStyle4
        Me.TabelaZa.RowTemplate.Height = 18
        Me.TabelaZa.RowTemplate.ReadOnly = True
        Me.TabelaZa.RowTemplate.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.TabelaZa.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TabelaZa.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.TabelaZa.ShowCellToolTips = False
        Me.TabelaZa.Size = New System.Drawing.Size(252, 455)
        Me.TabelaZa.TabIndex = 221
        '
        'Lp
        '
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.Lp.DefaultCellStyle = DataGridViewCellStyle5
        Me.Lp.HeaderText = "Lp"
        Me.Lp.MaxInputLength = 5
        Me.Lp.Name = "Lp"
        Me.Lp.ReadOnly = True
        Me.Lp.Width = 40
        '
        'Nazwisko
        '
        Me.Nazwisko.HeaderText = "Nazwisko"
        Me.Nazwisko.Name = "Nazwisko"
        Me.Nazwisko.ReadOnly = True
        Me.Nazwisko.Width = 190
        '
        'NumKarty
        '
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        Me.NumKarty.DefaultCellStyle = DataGridViewCellStyle2
        Me.NumKarty.HeaderText = "NumKarty"
        Me.NumKarty.Name = "NumKarty"
        Me.NumKarty.ReadOnly = True
        Me.NumKarty.Width = 300
        '
        'Autonum
        '
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        Me.Autonum.DefaultCellStyle = DataGridViewCellStyle3
        Me.Autonum.HeaderText = "Autonum"
        Me.Autonum.Name = "Autonum"
        Me.Autonum.ReadOnly = True
        '
        'PrintDialogTabela
        '
        Me.PrintDialogTabela.UseEXDialog = True
        '
        'Klawisz_Zapisz
        '
        Me.Klawisz_Zapisz.Enabled = False
        Me.Klawisz_Zapisz.Location = New System.Drawing.Point(213, 46)
        Me.Klawisz_Zapisz.Name = "Klawisz_Zapisz"
        Me.Klawisz_Zapisz.Size = New System.Drawing.Size(100, 30)
        Me.Klawisz_Zapisz.TabIndex = 25
        Me.Klawisz_Zapisz.Text = "Zapisz"
        Me.Klawisz_Zapisz.UseVisualStyleBackColor = True
        '
        'edycjaKarta
        '
        Me.edycjaKarta.BackColor = System.Drawing.SystemColors.Window
        Me.edycjaKarta.Location = New System.Drawing.Point(343, 20)
        Me.edycjaKarta.MaxLength = 8
        Me.edycjaKarta.Name = "edycjaKarta"
        Me.edycjaKarta.ReadOnly = True
        Me.edycjaKarta.Size = New System.Drawing.Size(100, 20)
        Me.edycjaKarta.TabIndex = 38
        Me.edycjaKarta.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.Label1.Location = New System.Drawing.Point(340, 7)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(32, 13)
        Me.Label1.TabIndex = 154
        Me.Label1.Text = "Karta"
        '
        'edycjaNazwisko
        '
        Me.edycjaNazwisko.BackColor = System.Drawing.SystemColors.Window
        Me.edycjaNazwisko.Location = New System.Drawing.Point(76, 20)
        Me.edycjaNazwisko.MaxLength = 40
        Me.edycjaNazwisko.Name = "edycjaNazwisko"
        Me.edycjaNazwisko.ReadOnly = True
        Me.edycjaNazwisko.Size = New System.Drawing.Size(237, 20)
        Me.edycjaNazwisko.TabIndex = 14
        '
        'Ramka_edycja
        '
        Me.Ramka_edycja.Controls.Add(Me.Klawisz_Czytaj)
        Me.Ramka_edycja.Controls.Add(Me.Klawisz_Zapisz)
        Me.Ramka_edycja.Controls.Add(Me.edycjaKarta)
        Me.Ramka_edycja.Controls.Add(Me.Label1)
        Me.Ramka_edycja.Controls.Add(Me.edycjaNazwisko)
        Me.Ramka_edycja.Controls.Add(Me.Klawisz_Zrezygnuj)
        Me.Ramka_edycja.Controls.Add(Me.Label18)
        Me.Ramka_edycja.Location = New System.Drawing.Point(258, 91)
        Me.Ramka_edycja.Name = "Ramka_edycja"
        Me.Ramka_edycja.Size = New System.Drawing.Size(541, 82)
        Me.Ramka_edycja.TabIndex = 223
        Me.Ramka_edycja.TabStop = False
        '
        'Klawisz_Czytaj
        '
        Me.Klawisz_Czytaj.Enabled = False
        Me.Klawisz_Czytaj.Location = New System.Drawing.Point(343, 46)
        Me.Klawisz_Czytaj.Name = "Klawisz_Czytaj"
        Me.Klawisz_Czytaj.Size = New System.Drawing.Size(100, 30)
        Me.Klawisz_Czytaj.TabIndex = 156
        Me.Klawisz_Czytaj.Text = "Czytaj"
        Me.Klawisz_Czytaj.UseVisualStyleBackColor = True
        '
        'Klawisz_Zrezygnuj
        '
        Me.Klawisz_Zrezygnuj.Enabled = False
        Me.Klawisz_Zrezygnuj.Location = New System.Drawing.Point(76, 46)
        Me.Klawisz_Zrezygnuj.Name = "Klawisz_Zrezygnuj"
        Me.Klawisz_Zrezygnuj.Size = New System.Drawing.Size(100, 30)
        Me.Klawisz_Zrezygnuj.TabIndex = 67
        Me.Klawisz_Zrezygnuj.Text = "Zrezygnuj"
        Me.Klawisz_Zrezygnuj.UseVisualStyleBackColor = True
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.Label18.Location = New System.Drawing.Point(79, 7)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(53, 13)
        Me.Label18.TabIndex = 45
        Me.Label18.Text = "Nazwisko"
        '
        'Klawisz_Czytaj_zdarzenia
        '
        Me.Klawisz_Czytaj_zdarzenia.Enabled = False
        Me.Klawisz_Czytaj_zdarzenia.Location = New System.Drawing.Point(342, 19)
        Me.Klawisz_Czytaj_zdarzenia.Name = "Klawisz_Czytaj_zdarzenia"
        Me.Klawisz_Czytaj_zdarzenia.Size = New System.Drawing.Size(100, 30)
        Me.Klawisz_Czytaj_zdarzenia.TabIndex = 86
        Me.Klawisz_Czytaj_zdarzenia.Text = "Czytaj zdarzenia"
        Me.Klawisz_Czytaj_zdarzenia.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Label3)
        Me.GroupBox2.Controls.Add(Me.Label5)
        Me.GroupBox2.Controls.Add(Me.DoOdczytania)
        Me.GroupBox2.Controls.Add(Me.Klawisz_Czytaj_zdarzenia)
        Me.GroupBox2.Controls.Add(Me.Odczytanych)
        Me.GroupBox2.Controls.Add(Me.txtRekord)
        Me.GroupBox2.Location = New System.Drawing.Point(257, 188)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(540, 104)
        Me.GroupBox2.TabIndex = 224
        Me.GroupBox2.TabStop = False
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(142, 50)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(109, 13)
        Me.Label3.TabIndex = 83
        Me.Label3.Text = "Odczytanych zdarzeń"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(142, 76)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(69, 13)
        Me.Label5.TabIndex = 82
        Me.Label5.Text = "Ilość zdarzeń"
        '
        'DoOdczytania
        '
        Me.DoOdczytania.Location = New System.Drawing.Point(74, 71)
        Me.DoOdczytania.Name = "DoOdczytania"
        Me.DoOdczytania.ReadOnly = True
        Me.DoOdczytania.Size = New System.Drawing.Size(62, 20)
        Me.DoOdczytania.TabIndex = 79
        Me.DoOdczytania.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Odczytanych
        '
        Me.Odczytanych.Location = New System.Drawing.Point(74, 45)
        Me.Odczytanych.MaxLength = 5
        Me.Odczytanych.Name = "Odczytanych"
        Me.Odczytanych.ReadOnly = True
        Me.Odczytanych.Size = New System.Drawing.Size(62, 20)
        Me.Odczytanych.TabIndex = 78
        Me.Odczytanych.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'txtRekord
        '
        Me.txtRekord.Location = New System.Drawing.Point(74, 19)
        Me.txtRekord.Name = "txtRekord"
        Me.txtRekord.ReadOnly = True
        Me.txtRekord.Size = New System.Drawing.Size(238, 20)
        Me.txtRekord.TabIndex = 77
        '
        'Button1
        '
        Me.Button1.Enabled = False
        Me.Button1.Location = New System.Drawing.Point(800, -6)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(58, 603)
        Me.Button1.TabIndex = 225
        Me.Button1.Text = "800; 0"
        Me.Button1.UseVisualStyleBackColor = True
        Me.Button1.Visible = False
        '
        'Button3
        '
        Me.Button3.Enabled = False
        Me.Button3.Location = New System.Drawing.Point(0, 600)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(858, 41)
        Me.Button3.TabIndex = 226
        Me.Button3.Text = "0; 600"
        Me.Button3.UseVisualStyleBackColor = True
        Me.Button3.Visible = False
        '
        'Button4
        '
        Me.Button4.Enabled = False
        Me.Button4.Location = New System.Drawing.Point(0, 541)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(49, 60)
        Me.Button4.TabIndex = 227
        Me.Button4.Text = "1022 ;710"
        Me.Button4.UseVisualStyleBackColor = True
        Me.Button4.Visible = False
        '
        'Program
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1459, 978)
        Me.Controls.Add(Me.Button4)
        Me.Controls.Add(Me.Button3)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.TabelaZa)
        Me.Controls.Add(Me.Ramka_edycja)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Fr_klawisze)
        Me.Controls.Add(Me.Tasma)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Pionowa1)
        Me.Controls.Add(Me.Pionowa)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "Program"
        Me.Text = "Program"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.Fr_klawisze.ResumeLayout(False)
        Me.Fr_klawisze.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.TabelaZa, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Ramka_edycja.ResumeLayout(False)
        Me.Ramka_edycja.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Fr_klawisze As System.Windows.Forms.GroupBox
    Friend WithEvents Klawisz_Koniec As System.Windows.Forms.Button
    Friend WithEvents Tasma As System.Windows.Forms.ProgressBar
    Friend WithEvents Button2 As System.Windows.Forms.Button
End Class
