' On load, builds today's date as a zero-padded year-month-day string, reads the saved USB port
' setting, fills the crew table and scans COM ports; clicking a table row takes its Lp value to
' fill the fields.
Partial Public Class Program
    Inherits System.Windows.Forms.Form

    Private Sub Program_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        ' Any failing step is skipped and the following ones still run.
        On Error Resume Next

        Me.Refresh()
        DataDzisiejsza = Today.Year
        ' Single-digit months get a leading zero, so month 3 becomes "03" and the string keeps a
        ' fixed width.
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

        ' Gives an empty string when no port was saved.
        PortUSB = GetSetting(My.Application.Info.Title, "Properties", "PortUSB", "")

        Wpisywanie_tabeli_zaloga()

        ListaDostepnychPortowCom()
        Przeszukaj_porty_znajdz_czytnik_USB()

    End Sub
    Private Sub TabelaZa_Click(sender As Object, e As System.EventArgs) Handles TabelaZa.Click
        On Error Resume Next
        TabelaZa.RowsDefaultCellStyle.SelectionBackColor = Color.Yellow
        TabelaZa.RowsDefaultCellStyle.SelectionForeColor = Color.Black
        ' Autonumer is set before Wypelnianie_rubryk_szukanie_Lp is called.
        Autonumer = TabelaZa.CurrentRow.Cells("Lp").Value
        Wypelnianie_rubryk_szukanie_Lp()
        Ktora = "0"
    End Sub
End Class
