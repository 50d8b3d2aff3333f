' Fills a read-only comparison grid from the semicolon-separated lines in csv when the form loads.
' The first line supplies the column headers and each later line becomes a row, with cells after
' the first tinted by whether they start with "Sim" or "Não". criaColuna appends each header
' column before rows are added.
Imports Gizmox.WebGUI.Forms

Public Class JComparadorCandidaturas
    Public csv As String()
    Private Sub JComparadorCandidaturas_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' csv must be set before the form loads, and an empty array closes the form at once.
        If csv.Length = 0 Then
            Me.Close()
            Exit Sub
        End If
        'cria as colunas
        Dim cols() As String = csv(0).Split(";"c)
        Dim nr_colunas As Integer = cols.Length
        Dim i, k As Integer

        ' Each column takes 100 of 981 width units, so 7 columns leave 281.
        Dim sobrante As Integer = 981 - (nr_colunas * 100)
        ' With a single header field there is nothing to compare, and the grid styling below is
        ' skipped.
        If nr_colunas = 1 Then
            Exit Sub
        End If
        ' Starts at 1, so the text of the first header field never becomes a new column.
        For i = 1 To nr_colunas - 1
            criaColuna(cols(i), "", 100, False)
        Next
        For i = 1 To csv.Length - 1
            Dim linha As String = csv(i)
            Dim itens() As String = linha.Split(";"c)
            ' Lines with no semicolon, such as blank ones, are skipped.
            If itens.Length = 1 Then
                Continue For
            End If
            dgComparador.Rows.Add()
            k = dgComparador.Rows.Count - 1
            For j As Integer = 0 To itens.Length - 1
                dgComparador.Rows(k).Cells(j).Value = itens(j).Trim
                If j > 0 Then
                    If itens(j).Trim.StartsWith("Sim") Then
                        dgComparador.Rows(k).Cells(j).Style.BackColor = System.Drawing.Color.LightGreen
                    End If
                    If itens(j).Trim.StartsWith("Não") Then
                        dgComparador.Rows(k).Cells(j).Style.BackColor = System.Drawing.Color.LightPink
                    End If
                End If

            Next

        Next
        ' A leftover below 300, from seven or more columns, widens the first column to 300.
        If sobrante < 300 Then
            sobrante = 300
            dgComparador.Columns(0).AutoSizeMode = DataGridViewAutoSizeColumnMode.NotSet
            dgComparador.Columns(0).Width = sobrante
        End If
        dgComparador.RowHeadersVisible = False
        dgComparador.EnableHeadersVisualStyles = False
        dgComparador.ColumnHeadersHeight = 50

        dgComparador.Columns(0).DefaultCellStyle.WrapMode = DataGridViewTriState.[True]
        dgComparador.Columns(0).Frozen = True
        dgComparador.AllowUserToAddRows = False
        dgComparador.AllowUserToDeleteRows = False
        dgComparador.ReadOnly = True


    End Sub

    Private Sub criaColuna(texto As String, nome As String, tamanho As Integer, criterios As Boolean)
        Dim col As New DataGridViewTextBoxColumn
        col.HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
        col.HeaderText = texto
        col.Name = nome
        col.Width = tamanho
        dgComparador.Columns.Add(col)

    End Sub
End Class
