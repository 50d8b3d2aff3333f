Imports CentralMatriculas

' Last year's applications of the group sent again for this year, but not for pupils who passed.
Public Class JGerarCandidaturasRepetentesTests

    Private Const Agrupamento As Integer = 172314

    <Fact>
    Public Sub GeraAsDeQuemNaoTransitou()
        Sessao(Agrupamento)
        ' Ana passed last year's 1st cycle (level 5, before the 5th year).
        Insere("M_Turma", "PK_Turma", 314, "AnoLectivo", AnoLetivoCentral - 1, "Designacao", "A")
        Insere("I_IdentAluno", "PK_IdentAluno", 314, "NumeroProcesso", 3141, "Nome", "Ana Rio")
        ' Ana's enrolment is marked "Transita" at level 5. Process 3142 (Rui) has no enrolment at
        ' all.
        Insere("M_Matricula", "PK_Matricula", 314, "FK_Aluno", 314, "FK_Turma", 314, "FK_Nivel", 5, "TransitaExtenso", "Transita")
        Dim ana = Candidatura("CC 3141", "Ana Rio", Linha(Agrupamento, 5314, 9))
        Dim rui = Candidatura("CC 3142", "Rui Rio", Linha(Agrupamento, 5314, 9))
        ana.Processo = 3141
        rui.Processo = 3142
        ' Both applications belong to last year. Only such applications are candidates for
        ' regeneration.
        ana.AnoLetivo = AnoLetivoCentral - 1
        rui.AnoLetivo = AnoLetivoCentral - 1
        Envia(ana, rui)

        ' Menu option 9 opens the generator for curricular year 9.
        MenuCMTests.NoMenu(Sub(m) NoDialogo(Of JGerarCandidaturasRepetentes)(Sub() m.cmbOpcoes.SelectedIndex = 9,
            Sub(f)
                Assert.Equal("Ano curricular: 5.º Ano", f.lblAnoCurricular.Text)
                f.btnGerar.PerformClick()
                ' Of the two applications, only Rui's is resent.
                Assert.Equal("Candidaturas de continuação enviadas: 1", f.lblResultado.Text)
            End Sub), Agrupamento, 9)

        Dim desteAno = CentralCandidaturasService.PreparaEEnviaCandidaturasManuaisParaEnvio(Municipio, AnoLetivoCentral, Agrupamento, {9}.ToList())
        ' Ana, who passed, gets no application this year.
        Assert.Equal({"Rui Rio"}, desteAno.Select(Function(c) c.NomeAluno))
    End Sub

End Class
