Imports CentralMatriculas

' The shortened school and course names that the grids and the offers combo show; the grid, combo
' and text helpers the forms rest on.
Public Class UiExtensionsTests

    <Fact>
    Public Sub EncurtaNomesDeEscolasECursos()
        ' "Escola Básica" becomes "EB" and the town is dropped when it equals the given
        ' municipality; Sintra differs from Lisboa, so it stays.
        Assert.Equal("EB de Benfica", "Escola Básica de Benfica, Lisboa".ReduzNomeEscolaMunicipio("Lisboa"))
        Assert.Equal("JI do Sol, Sintra", "Jardim de Infância do Sol, Sintra".ReduzNomeEscolaMunicipio("Lisboa"))
        Assert.Equal("ES Camões", "Escola Secundária Camões".ReduzNomeEscolaMunicipio("Lisboa"))
        ' The "Ensino Secundário, " prefix goes, "Ensino Básico" shrinks to "Básico", and the "do
        ' Ensino Básico" tail of a cycle is cut.
        Assert.Equal("Ciências e Tecnologias", "Ensino Secundário, Ciências e Tecnologias".ReduzNomeCursoMunicipio())
        Assert.Equal("Básico", "Ensino Básico".ReduzNomeCursoMunicipio())
        Assert.Equal("1.º Ciclo", "1.º Ciclo do Ensino Básico".ReduzNomeCursoMunicipio())
    End Sub

    <Fact>
    Public Sub GrelhaSemColunasEscondidasEPaginaDaLinha()
        ' With internal paging at 10 items a page, a line's page is line \ 10 + 1.
        Dim grelha As New Gizmox.WebGUI.Forms.DataGridView With {.UseInternalPaging = True, .ItemsPerPage = 10}
        grelha.Columns.Add(New Gizmox.WebGUI.Forms.DataGridViewTextBoxColumn With {.Name = "Nome"})
        grelha.Columns.Add(New Gizmox.WebGUI.Forms.DataGridViewTextBoxColumn With {.Name = "Oculta", .Visible = False})
        grelha.Rows.Add("Ana", "x")
        ' The hidden column "Oculta" is left out of the table, so the only column is "Nome" and
        ' its first cell holds the row's first value.
        Dim tabela = grelha.ToDataTable(False)
        Assert.Equal({"Nome"}, tabela.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName))
        Assert.Equal("Ana", tabela.Rows(0)(0))

        ' Lines 0 to 9 are on the first page.
        grelha.SetPage(5)
        Assert.Equal(1, grelha.CurrentPage)
        grelha.SetPage(10)
        Assert.Equal(2, grelha.CurrentPage)
    End Sub

    <Fact>
    Public Sub ComboSaltaOMesmoValorEscolhidoOutraVez()
        Dim tabela As New DataTable
        tabela.SetStructure(Of Integer, String)()
        tabela.Rows.Add(5, "5.º ano")
        ' The combo needs a BindingContext to bind its data source outside a form.
        Dim combo As New Gizmox.WebGUI.Forms.ComboBox With {.BindingContext = New BindingContext()}
        combo.SetDataSource(tabela)
        combo.SelectedIndex = 0
        ' The first call sees value 5 as new and returns False; the second sees the same 5 again
        ' and returns True.
        Assert.False(combo.SkipSelectedValueChanged(Of Integer)())
        Assert.True(combo.SkipSelectedValueChanged(Of Integer)())
    End Sub

    <Fact>
    Public Sub ParteOTextoNasFrasesSemRepetir()
        ' Each piece ends at a sentence end, keeps its leading space and is at most 10 characters
        ' long; " Ijklmnop." is exactly 10.
        Assert.Equal({"Abcdefgh.", " Ijklmnop.", " Qrstuvwx.", " Yz"}, "Abcdefgh. Ijklmnop. Qrstuvwx. Yz".MidToList(10))
    End Sub

End Class
