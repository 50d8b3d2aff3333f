Imports CentralMatriculas

' The comparator grid built from the csv its caller hands over.
Public Class JComparadorCandidaturasTests

    ''' <summary>
    ''' ParamArray lets Abre() pass an empty csv. The form is shown modeless and returned for
    ''' inspection.
    ''' </summary>
    Private Function Abre(ParamArray linhas As String()) As JComparadorCandidaturas
        Dim form As New JComparadorCandidaturas With {.csv = linhas}
        form.Show()
        Return form
    End Function

    <Fact>
    Public Sub MostraUmaColunaPorCandidaturaECoresDasRespostas()
        ' The first line gives the column headers, split on ";". An answer starting with "Sim" is
        ' expected to be green and one starting with "Não" pink, including "Não, fora" and "Sim,
        ' área".
        Using form = Abre("Critérios;Ana;Rui", "Irmãos na escola;Sim;Não", "", "Residência;Não, fora;Sim, área")
            Dim grid = form.dgComparador
            Assert.Equal({"Critérios", "Ana", "Rui"}, grid.Columns.Cast(Of System.Windows.Forms.DataGridViewColumn).Select(Function(c) c.HeaderText))
            ' The blank line is skipped: two criterion rows.
            Assert.Equal(2, grid.Rows.Count)
            Assert.Equal("Residência", grid.Rows(1).Cells(0).Value)
            Assert.Equal(Color.LightGreen, grid.Rows(0).Cells(1).Style.BackColor)
            Assert.Equal(Color.LightPink, grid.Rows(0).Cells(2).Style.BackColor)
            Assert.Equal(Color.LightPink, grid.Rows(1).Cells(1).Style.BackColor)
            Assert.Equal(Color.LightGreen, grid.Rows(1).Cells(2).Style.BackColor)
            Assert.True(grid.ReadOnly)
        End Using
    End Sub

    <Fact>
    Public Sub FechaSeOCsvVierVazio()
        ' With no lines, the form must end up either disposed or hidden.
        Dim form = Abre()
        Assert.True(form.IsDisposed OrElse Not form.Visible)
    End Sub

End Class
