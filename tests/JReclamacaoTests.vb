Imports CentralMatriculas
Imports InovarSisoDal.CentralCandidaturas

' Job 14: the complaints about this group's lines, on a year's choice and from the menu.
Public Class JReclamacaoTests

    Private Const Agrupamento As Integer = 172312

    <Fact>
    Public Sub ListaAsReclamacoesDasLinhasDoAgrupamento()
        Sessao(Agrupamento)
        Dim nossa = Linha(Agrupamento, 5312, 9)
        nossa.NomeEscola = "Escola Básica da Serra"
        nossa.SitInfluenciaMoradaResidenciaEncEduc = SITUACAOINFLUENCIA.RECLAMADA
        Dim deOutro = Linha(171000, 5202, 9, 2)
        deOutro.SitInfluenciaMoradaAluno = SITUACAOINFLUENCIA.RECLAMADA
        Dim ana = Candidatura("CC 312", "Ana Serra", nossa, deOutro)
        ana.NomeEncEduc = "João Serra"
        Envia(ana, Candidatura("CC 313", "Rui Serra", Linha(Agrupamento, 5312, 9)))

        ' MenuCM.cmbAno_SelectedValueChanged opens the dialog only when there are complaints.
        Assert.Single(New ReclamacaoController().Reclamacoes)

        ' MenuCM.MostrarReclamacoes
        NoDialogo(Of JReclamacao)(Sub()
                                      Dim f As New JReclamacao()
                                      f.PopulateForm()
                                      f.ShowDialog()
                                  End Sub,
            Sub(f)
                Dim linhas = f.dgReclamacoes.Rows.Cast(Of DataGridViewRow).Select(Function(r) String.Join("|", r.Cells.Cast(Of DataGridViewCell).Select(Function(c) c.Value)))
                Assert.Equal({"Ana Serra|CC 312|Escola Básica da Serra|Residência do EE|João Serra"}, linhas)
            End Sub)
    End Sub

End Class
