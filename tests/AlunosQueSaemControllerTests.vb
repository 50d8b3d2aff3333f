Imports CentralMatriculas

' The group's pupils who apply to another group.
Public Class AlunosQueSaemControllerTests

    Private Const Agrupamento As Integer = 172252
    Private Const OutroAgrupamento As Integer = 171000

    <Fact>
    Public Sub MostraEscolaETurmaDeQuemSai()
        Sessao(Agrupamento)
        Insere("D_EscolasAgrupamento", "PK_EscolaAgrupamento", 9, "CodigoEscolaMISI", 3001, "NomeEscola", "EB do Sol", "Activa", True)
        Insere("D_NomeAnoEscolar", "PK_NomeAnoEscolar", 8, "Designacao", "4.º Ano", "NomeAbreviadoParaTurma", "4")
        ' Class B of year 8, whose short name is "4", so the pupil's class is expected as "4 B".
        Insere("M_Turma", "PK_Turma", 90, "FK_Escola", 9, "AnoLectivo", AnoLetivoCentral, "Designacao", "B", "FK_Ano", 8)
        ' The other document and the tax number both equal the application's identifier below.
        Insere("I_IdentAluno", "PK_IdentAluno", 5, "NumeroProcesso", 505, "Nome", "Eva Sai", "Id_TipoDocIdent", 2, "OutroDocIdent", "444444444", "NFiscal", 444444444)
        Insere("M_Matricula", "PK_Matricula", 305, "FK_Aluno", 5, "FK_Turma", 90, "FK_SituacaoDaMatricula", 1, "FK_Nivel", 5)
        ' The application's only line asks for the other group, which makes Eva a pupil who
        ' leaves.
        Envia(Candidatura("444444444", "Eva Sai", Linha(OutroAgrupamento, 4001, 9)))

        Dim sai = Assert.Single(New AlunosQueSaemController().GetAlunosQueSaem(9))

        ' The school is expected under the group's own name for it in D_EscolasAgrupamento, and
        ' the process number comes from the pupil's record.
        Assert.Equal({"505", "Eva Sai", "EB do Sol", "4 B"}, {sai.processo.ToString(), sai.nome, sai.escola, sai.turma})
        ' The returned header carries the application's line as sent, with the other group's code.
        Assert.Equal(OutroAgrupamento, sai.cabecalhoCentral.LinhasCandidatura.Single().CodigoAgrupamento)
        ' No pupil of the level that applies for the 10th year: nothing to look for.
        Assert.Empty(New AlunosQueSaemController().GetAlunosQueSaem(14))
    End Sub

End Class
