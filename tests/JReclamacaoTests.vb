Imports CentralMatriculas
Imports InovarSisoDal.CentralCandidaturas

' The complaints about this group's lines, on a year's choice and from the menu.
Public Class JReclamacaoTests

    ''' <summary>
    ''' The grid lists only this group's complaints, so the complaint on deOutro, whose line is in
    ''' group 171000, must stay out of it.
    ''' </summary>
    Private Const Agrupamento As Integer = 172312

    <Fact>
    Public Sub ListaAsReclamacoesDasLinhasDoAgrupamento()
        Sessao(Agrupamento)
        ' The year code 9 is the year that EscolheAno picks below, so this line falls in the year
        ' whose complaints the dialog shows.
        Dim nossa = Linha(Agrupamento, 5312, 9)
        nossa.NomeEscola = "Escola Básica da Serra"
        nossa.SitInfluenciaMoradaResidenciaEncEduc = SITUACAOINFLUENCIA.RECLAMADA
        ' This is the second line of Ana's own application, but it belongs to another group and
        ' its complaint is on the pupil's address, so it must not appear in this group's list.
        Dim deOutro = Linha(171000, 5202, 9, 2)
        deOutro.SitInfluenciaMoradaAluno = SITUACAOINFLUENCIA.RECLAMADA
        Dim ana = Candidatura("CC 312", "Ana Serra", nossa, deOutro)
        ana.NomeEncEduc = "João Serra"
        ' Rui's line is in this group but carries no complaint, so he must stay out of the list.
        Envia(ana, Candidatura("CC 313", "Rui Serra", Linha(Agrupamento, 5312, 9)))

        ' Exactly one complaint is expected: nossa's, and not deOutro's or Rui's.
        Assert.Single(New ReclamacaoController().Reclamacoes)

        ' Choosing a year opens the dialog when there are complaints; so does the menu's option.
        Dim ve As Action(Of JReclamacao) = Sub(f)
                                               ' Each row becomes its cell values joined by "|", so
                                               ' a whole row can be compared as one string.
                                               Dim linhas = f.dgReclamacoes.Rows.Cast(Of DataGridViewRow).Select(Function(r) String.Join("|", r.Cells.Cast(Of DataGridViewCell).Select(Function(c) c.Value)))
                                               ' The "Residência do EE" cell follows from the
                                               ' complaint being on
                                               ' SitInfluenciaMoradaResidenciaEncEduc, and the last
                                               ' cell is the parent's name set on ana.
                                               Assert.Equal({"Ana Serra|CC 312|Escola Básica da Serra|Residência do EE|João Serra"}, linhas)
                                           End Sub
        MenuCMTests.NoMenu(Sub(m)
                               ' Choosing year 9 must open the dialog on its own, because ve is
                               ' given.
                               MenuCMTests.EscolheAno(m, 9, ve)
                               ' Option index 2 of the menu is the second way in, and it is
                               ' checked with the same ve, so both ways must show the same row.
                               NoDialogo(Of JReclamacao)(Sub() m.cmbOpcoes.SelectedIndex = 2, ve)
                           End Sub, Agrupamento)
    End Sub

End Class
