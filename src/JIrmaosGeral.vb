Imports InovarSisoDal.CentralCandidaturas

Public Class JIrmaosGeral

    ''' <summary>
    ''' One row for each sibling-flagged line of the group in each application, in the order
    ''' given (the clicked application first): the siblings the application names, beside the
    ''' pupils enrolled at that school in the central's school year whose names carry the surnames
    ''' of the pupil or of the guardian.
    ''' </summary>
    Sub Populate(candidaturas As List(Of CandidaturaCab))
        dgIrmaos.Rows.Clear()
        Dim anoLetivo = GetAnoLetivoCentral()
        For Each cand In candidaturas
            Dim apelidos = PesquisaIrmaosService.GetListDoisApelidos(cand.NomeAluno)
            Dim apelidosEE = PesquisaIrmaosService.GetListDoisApelidos(If(cand.NomeEncEduc, ""))
            For Each linha In cand.LinhasCandidatura.Where(Function(l) l.TemIrmaosNaEscola AndAlso l.CodigoAgrupamento = GetCodAgrupamento())
                Dim alunos = PesquisaIrmaosService.SearchForStudent(anoLetivo, linha.CodigoEscola, apelidos, apelidosEE)
                dgIrmaos.Rows.Add(cand.NomeAluno, linha.NomeEscola, linha.NomesIrmaos, linha.AnosFreqIrmaos,
                                  String.Join(vbNewLine, alunos.Select(Function(a) $"{a.Processo} - {a.Nome} ({a.Ano} {a.Turma}; EE: {a.EE})")))
            Next
        Next
    End Sub

End Class
