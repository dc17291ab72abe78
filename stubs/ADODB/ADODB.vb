' Stand-in for Microsoft's ADODB COM library (ActiveX Data Objects), which no registry serves
' and which needs Windows. Only the members DS30 calls: the work is handed to SQLite through
' Mono.Data.Sqlite. The Jet file named after "Data Source=" is a SQLite file here.
Imports System.Data
Imports System.IO
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace ADODB

    Public Enum CursorTypeEnum
        adOpenDynamic = 2
        adOpenStatic = 3
    End Enum

    Public Enum LockTypeEnum
        adLockOptimistic = 3
    End Enum

    Public Enum ObjectStateEnum
        adStateClosed = 0
        adStateOpen = 1
    End Enum

    Public Class Connection
        Friend Polaczenie As SqliteConnection

        Public ReadOnly Property State As ObjectStateEnum
            Get
                If Polaczenie Is Nothing Then Return ObjectStateEnum.adStateClosed
                Return ObjectStateEnum.adStateOpen
            End Get
        End Property

        ' Like Jet, the database file must exist; its password is not used.
        Public Sub Open(ByVal ConnectionString As String)
            Dim Plik As String = Regex.Match(ConnectionString, "Data Source=([^;]*)", RegexOptions.IgnoreCase).Groups(1).Value.Trim()
            If Not File.Exists(Plik) Then Throw New FileNotFoundException("Nie można odnaleźć pliku bazy danych", Plik)
            Dim Nowe As New SqliteConnection("Data Source=" & Path.GetFullPath(Plik))
            Nowe.Open()
            Polaczenie = Nowe
        End Sub

        Public Sub Close()
            If Polaczenie IsNot Nothing Then Polaczenie.Close()
            Polaczenie = Nothing
        End Sub

        ' Jet's autonumber becomes SQLite's autonumbered key.
        Public Sub Execute(ByVal CommandText As String)
            ' ADO's Execute is a function that also returns a Recordset. This stub returns
            ' nothing, so a caller can't read query results through it.
            Using Polecenie As New SqliteCommand(Regex.Replace(CommandText, "\bint IDENTITY\b", "INTEGER PRIMARY KEY AUTOINCREMENT", RegexOptions.IgnoreCase), Polaczenie)
                Polecenie.ExecuteNonQuery()
            End Using
        End Sub
    End Class

    Public Class Field
        Private ReadOnly Zbior As Recordset
        Private ReadOnly Kolumna As Integer

        Friend Sub New(ByVal Zbior As Recordset, ByVal Kolumna As Integer)
            Me.Zbior = Zbior
            Me.Kolumna = Kolumna
        End Sub

        Public Property Value As Object
            Get
                Return Zbior.Biezacy()(Kolumna)
            End Get
            Set(ByVal Wartosc As Object)
                Zbior.Biezacy()(Kolumna) = Wartosc
                If Not Zbior.Zmienione.Contains(Kolumna) Then Zbior.Zmienione.Add(Kolumna)
            End Set
        End Property
    End Class

    ' A recordset holds all the rows of its SELECT; Update writes the current row back to the
    ' table the SELECT names, keyed by its autonumber Lp.
    Public Class Recordset
        Public ActiveConnection As Connection
        Private Tabela As String
        Private Kolumny As New List(Of String)
        Private Wiersze As New List(Of Object())
        Private Pozycja As Integer
        Private Nowy As Boolean
        Friend Zmienione As New List(Of Integer)
        Private Otwarty As Boolean

        Public ReadOnly Property State As ObjectStateEnum
            Get
                Return If(Otwarty, ObjectStateEnum.adStateOpen, ObjectStateEnum.adStateClosed)
            End Get
        End Property

        ''' <summary>
        ''' CursorType and LockType are ignored, and every recordset is a snapshot of the rows read
        ''' at Open. Unlike an ADO dynamic cursor, it does not show rows that other connections
        ''' change or add later.
        ''' </summary>
        Public Sub Open(ByVal Source As String, ByVal Polaczenie As Connection, ByVal CursorType As CursorTypeEnum, ByVal LockType As LockTypeEnum)
            ActiveConnection = Polaczenie
            Tabela = Regex.Match(Source, "\bFROM\s+\[?(\w+)", RegexOptions.IgnoreCase).Groups(1).Value
            Kolumny.Clear()
            Wiersze.Clear()
            Using Polecenie As New SqliteCommand(Source, Polaczenie.Polaczenie), Czytnik = Polecenie.ExecuteReader()
                For i As Integer = 0 To Czytnik.FieldCount - 1
                    Kolumny.Add(Czytnik.GetName(i))
                Next
                While Czytnik.Read()
                    Dim Wiersz(Czytnik.FieldCount - 1) As Object
                    Czytnik.GetValues(Wiersz)
                    Wiersze.Add(Wiersz)
                End While
            End Using
            Pozycja = 0
            Otwarty = True
        End Sub

        Public Sub Close()
            ' This only clears the flag and keeps the rows. ADO frees them, and any later use of
            ' the recordset fails there.
            Otwarty = False
        End Sub

        ' Fails, as ADO does, when the recordset is not open.
        Public ReadOnly Property RecordCount As Integer
            Get
                If Not Otwarty Then Throw New InvalidOperationException("Obiekt jest zamknięty")
                Return Wiersze.Count
            End Get
        End Property

        Public ReadOnly Property EOF As Boolean
            Get
                ' This answers even when the recordset is closed, whereas ADO raises an error.
                Return Pozycja >= Wiersze.Count
            End Get
        End Property

        Public Sub MoveFirst()
            Pozycja = 0
        End Sub

        Public Sub MoveLast()
            Pozycja = Wiersze.Count - 1
        End Sub

        Public Sub MoveNext()
            ' This moves past the end without error, unlike ADO, which raises one when EOF is
            ' already true.
            Pozycja += 1
        End Sub

        Default Public ReadOnly Property Fields(ByVal Name As String) As Field
            Get
                Dim Kolumna As Integer = Kolumny.FindIndex(Function(k) String.Equals(k, Name, StringComparison.OrdinalIgnoreCase))
                If Kolumna < 0 Then Throw New ArgumentException("Brak pola " & Name)
                Return New Field(Me, Kolumna)
            End Get
        End Property

        ' Fails, as ADO does, when there is no current row.
        Friend Function Biezacy() As Object()
            If Pozycja < 0 Or Pozycja >= Wiersze.Count Then Throw New InvalidOperationException("Brak bieżącego rekordu")
            Return Wiersze(Pozycja)
        End Function

        Public Sub AddNew()
            Dim Wiersz(Kolumny.Count - 1) As Object
            For i As Integer = 0 To Wiersz.Length - 1
                Wiersz(i) = DBNull.Value
            Next
            Wiersze.Add(Wiersz)
            Pozycja = Wiersze.Count - 1
            Nowy = True
            Zmienione.Clear()
        End Sub

        Public Sub Update()
            Dim Wiersz As Object() = Biezacy()
            Dim Lp As Integer = Kolumny.FindIndex(Function(k) String.Equals(k, "Lp", StringComparison.OrdinalIgnoreCase))
            Using Polecenie As New SqliteCommand()
                Polecenie.Connection = ActiveConnection.Polaczenie
                Dim Nazwy As New List(Of String)
                For Each Kolumna As Integer In Zmienione
                    Nazwy.Add("[" & Kolumny(Kolumna) & "]")
                    Polecenie.Parameters.AddWithValue("@p" & Kolumna, Wiersz(Kolumna))
                Next
                If Nowy Then
                    Dim Parametry As New List(Of String)
                    For Each Kolumna As Integer In Zmienione
                        Parametry.Add("@p" & Kolumna)
                    Next
                    Polecenie.CommandText = "INSERT INTO [" & Tabela & "] (" & String.Join(",", Nazwy) & ") VALUES (" & String.Join(",", Parametry) & ")"
                    Polecenie.ExecuteNonQuery()
                    Polecenie.CommandText = "SELECT last_insert_rowid()"
                    If Lp >= 0 Then Wiersz(Lp) = Polecenie.ExecuteScalar()
                ElseIf Zmienione.Count > 0 Then
                    For i As Integer = 0 To Nazwy.Count - 1
                        Nazwy(i) = Nazwy(i) & " = @p" & Zmienione(i)
                    Next
                    Polecenie.CommandText = "UPDATE [" & Tabela & "] SET " & String.Join(", ", Nazwy) & " WHERE [Lp] = @lp"
                    Polecenie.Parameters.AddWithValue("@lp", Wiersz(Lp))
                    Polecenie.ExecuteNonQuery()
                End If
            End Using
            Nowy = False
            Zmienione.Clear()
        End Sub
    End Class

End Namespace
