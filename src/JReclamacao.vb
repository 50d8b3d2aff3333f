Imports Gizmox.WebGUI.Forms
Imports InovarSisoDal.CentralCandidaturas

Public Class JReclamacao

    ''' <summary>Lists the complaints the central has now.</summary>
    Public Sub PopulateForm()
        PopulateForm(New ReclamacaoController())
    End Sub

    ''' <summary>
    ''' One row for each complained influence area of a line of this group: the pupil, the
    ''' identification, the school, the area and the guardian who complained.
    ''' </summary>
    Public Sub PopulateForm(controller As ReclamacaoController)
        dgReclamacoes.Rows.Clear()
        If controller.Reclamacoes Is Nothing Then Exit Sub
        For Each c As CandidaturaCab In controller.Reclamacoes
            For Each l As CandidaturaLinha In c.LinhasCandidatura.Where(Function(x) x.CodigoAgrupamento = SharedFunctions.GetCodAgrupamento())
                If l.SitInfluenciaMoradaAluno = SITUACAOINFLUENCIA.RECLAMADA Then AdicionaLinha(c, l, "Residência do aluno")
                If l.SitInfluenciaMoradaResidenciaEncEduc = SITUACAOINFLUENCIA.RECLAMADA Then AdicionaLinha(c, l, "Residência do EE")
                If l.SitInfluenciaMoradaTrabalhoEncEduc = SITUACAOINFLUENCIA.RECLAMADA Then AdicionaLinha(c, l, "Trabalho do EE")
            Next
        Next
    End Sub

    Private Sub AdicionaLinha(c As CandidaturaCab, l As CandidaturaLinha, area As String)
        dgReclamacoes.Rows.Add(c.NomeAluno, c.NumeroDeIdentificacao, l.NomeEscola, area, c.NomeEncEduc)
    End Sub

End Class
