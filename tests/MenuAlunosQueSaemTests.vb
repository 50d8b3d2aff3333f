Imports CentralMatriculas

' The tab of the group's pupils who apply to another group.
Public Class MenuAlunosQueSaemTests

    Private Const Agrupamento As Integer = 179902
    Private Const OutroAgrupamento As Integer = 179903

    <Fact>
    Public Sub ListaQuemSaiEFiltraPorPalavras()
        ' The session is on group 179902 while the applications go to 179903, so these pupils are
        ' leaving the group.
        Sessao(Agrupamento)
        Insere("Agrupamentos_MISI", "Cod_Agrupamento", OutroAgrupamento, "Nome_Agrupamento", "Agrupamento do Rio")
        Insere("D_EscolasAgrupamento", "PK_EscolaAgrupamento", 9, "CodigoEscolaMISI", 3001, "NomeEscola", "EB do Sol", "Activa", True)
        Insere("D_NomeAnoEscolar", "PK_NomeAnoEscolar", 8, "Designacao", "4.º Ano", "NomeAbreviadoParaTurma", "4")
        ' School 9 and year 8 give the "EB do Sol" and "4 B" cells expected below.
        Insere("M_Turma", "PK_Turma", 90, "FK_Escola", 9, "AnoLectivo", AnoLetivoCentral, "Designacao", "B", "FK_Ano", 8)
        For Each a In {Tuple.Create(5, "Eva Sai"), Tuple.Create(6, "Rui Sai")}
            ' NFiscal 790000005 and 790000006 equal the application document numbers, which links
            ' each pupil to an application.
            Insere("I_IdentAluno", "PK_IdentAluno", a.Item1, "NumeroProcesso", 500 + a.Item1, "Nome", a.Item2, "Id_TipoDocIdent", 2, "OutroDocIdent", "79000000" & a.Item1, "NFiscal", 790000000 + a.Item1)
            Insere("M_Matricula", "PK_Matricula", 300 + a.Item1, "FK_Aluno", a.Item1, "FK_Turma", 90, "FK_SituacaoDaMatricula", 1, "FK_Nivel", 5)
            Envia(Candidatura((790000000 + a.Item1).ToString(), a.Item2, Linha(OutroAgrupamento, 4001, 9)))
        Next

        Using ctrl As New MenuAlunosQueSaem
            ctrl.Populate(9)
            ' The cells in order: name, process number (500 + 5), school, year short name with
            ' class, ID number, and the destination group's name.
            Assert.Equal({"Eva Sai", "505", "EB do Sol", "4 B", "790000005", "Agrupamento do Rio"},
                         ctrl.DG.Rows(0).Cells.Cast(Of DataGridViewCell).Select(Function(c) CStr(c.Value)))
            Assert.Equal("N.º de alunos: 2", ctrl.Label6.Text)
            ' The lower-case "eva" still finds "Eva Sai", and the count label follows the filter.
            ctrl.btnFiltro_Click("eva")
            Assert.Equal("Eva Sai", Assert.Single(ctrl.DG.Rows.Cast(Of DataGridViewRow)).Cells(0).Value)
            Assert.Equal("N.º de alunos: 1", ctrl.Label6.Text)
            ' Limpar brings both rows back, while Clear empties the grid.
            ctrl.btnLimpar_Click()
            Assert.Equal(2, ctrl.DG.Rows.Count)
            ctrl.Clear()
            Assert.Equal(0, ctrl.DG.Rows.Count)
        End Using
    End Sub

End Class
