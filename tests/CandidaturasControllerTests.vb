Imports CentralMatriculas
Imports InovarSisoDal.CentralCandidaturas

' The group's applications of a curricular year, completed and checked against the
' group's own records; and the controller's requests to the central.
Public Class CandidaturasControllerTests

    Private Const Agrupamento As Integer = 172250

    ''' <summary>
    ''' Every test starts from an emptied database and a session of this group.
    ''' </summary>
    Public Sub New()
        Sessao(Agrupamento)
    End Sub

    ''' <summary>
    ''' Reads the year's applications through the controller and picks the one with this identifier.
    ''' Single fails the test if none or several come back.
    ''' </summary>
    Private Shared Function DaCentral(numero As String, anoCurricular As Integer) As CandidaturaCab
        Return New CandidaturasController().getCandidaturas(anoCurricular).Single(Function(c) c.NumeroDeIdentificacao = numero)
    End Function

    <Fact>
    Public Sub CompletaECorrigeAsCandidaturasDoAno()
        ' The line's school name is expected from this MISI table, "Escola Básica da Luz", not
        ' from the group's shorter "EB da Luz" below.
        Insere("Escolas_MISI", "Cod_Escola", 1001, "Nome", "Escola Básica da Luz", "Agrup_Id", Agrupamento)
        ' Course 7 runs from curricular year code 5 to 13. The line below, of code 9 and course 7,
        ' is expected to be named "Ensino Básico" and described as "5.º Ano".
        Insere("CentralCursos", "Codigo", 7, "Nome", "Ensino Básico", "AnoCurricularInicial", 5, "AnoCurricularFinal", 13)
        ' Last school year the pupil of "CC 12345678..." was in the group's school 1001, with an
        ' individual programme and allowance band 2.
        Insere("D_EscolasAgrupamento", "PK_EscolaAgrupamento", 7, "CodigoEscolaMISI", 1001, "NomeEscola", "EB da Luz", "Activa", True)
        ' The class belongs to the year before the central's (2018), and its school 1001 is
        ' expected back as the application's previous-year school.
        Insere("M_Turma", "PK_Turma", 70, "FK_Escola", 7, "AnoLectivo", AnoLetivoCentral - 1, "Designacao", "A")
        ' The other document 12345678 is the start of the digits of "CC 123456789ZZ1", which ties
        ' Ana's application to this pupil.
        Insere("I_IdentAluno", "PK_IdentAluno", 1, "NumeroProcesso", 777, "Nome", "Ana Luz", "OutroDocIdent", "12345678")
        ' Cei True and allowance band 2 are the values expected back as NeeCei and
        ' EscalaoAbonoFamilia.
        Insere("M_Matricula", "PK_Matricula", 10, "FK_Aluno", 1, "FK_Turma", 70, "FK_SituacaoDaMatricula", 1, "FK_Nivel", 5, "Cei", True, "ReduzTurma", 0, "EscalaoAbonoFamilia", 2, "TransitaExtenso", "Transita", "DataMatricula", New Date(2018, 9, 1))
        Dim linhaLuz = Linha(Agrupamento, 1001, 9)
        linhaLuz.CodigoCurso = 7
        ' No pupil record shares Rui's "CI 55" or Eva's "PA X99". They serve the hidden-process
        ' checks at the end.
        Envia(Candidatura("CC 123456789ZZ1", "Ana Luz", linhaLuz),
              Candidatura("CI 55", "Rui Cinco", Linha(Agrupamento, 1001, 9)),
              Candidatura("PA X99", "Eva Sem Registo", Linha(Agrupamento, 1001, 9)))

        Dim ana = DaCentral("CC 123456789ZZ1", 9)

        Dim linhaAna = ana.LinhasCandidatura.Single()
        Assert.Equal({"Escola Básica da Luz", "Ensino Básico", "5.º Ano"}, {linhaAna.NomeEscola, linhaAna.NomeCurso, linhaAna.AnoDescricao})
        Assert.Equal({777, 1001, 2}, {ana.Processo, ana.CodigoEscolaAnoAnterior, ana.EscalaoAbonoFamilia})
        Assert.True(ana.NeeCei)
        ' Reading again by Id from the central shows that the corrections were written back there,
        ' flagged as made by the program.
        Dim corrigida = New CandidaturasController().getCandidaturaByID(ana.Id)
        Assert.Equal(777, corrigida.Processo)
        Assert.True(corrigida.NeeCei AndAlso corrigida.CorrigidaPeloInovarAlunos)
        Assert.False(SharedFunctions.ProcessoOculto("CC 123456789ZZ1"))
        ' Unknown to the group's records, or a "ci" identifier: the process number is hidden.
        Assert.True(SharedFunctions.ProcessoOculto("PA X99"))
        Assert.True(SharedFunctions.ProcessoOculto("CI 55"))
    End Sub

    <Fact>
    Public Sub ValidaSoCandidaturasComId()
        Envia(Candidatura("CC 20000001", "Validada", Linha(Agrupamento, 1001, 11)))
        Dim cand = DaCentral("CC 20000001", 11)
        Dim controller As New CandidaturasController

        ' An Id of 0 gives False. A real Id gives True, and the central's single line then reads
        ' as validated.
        Assert.False(controller.MarcaCandidatura(0, True))
        Assert.True(controller.MarcaCandidatura(cand.Id, True))
        Assert.True(controller.getCandidaturaByID(cand.Id).LinhasCandidatura.Single().Validada)
    End Sub

    <Fact>
    Public Sub AreaDeInfluenciaReclamacaoERemocaoNaCentralENaCandidatura()
        ' Two lines for curricular year code 14, at schools 1001 and 1002; only the 1001 line is
        ' changed below.
        Envia(Candidatura("CC 20000002", "Area", Linha(Agrupamento, 1001, 14), Linha(Agrupamento, 1002, 14, 2)))
        Dim cand = DaCentral("CC 20000002", 14)
        Dim controller As New CandidaturasController
        ' Reads the situation afresh from the central, while situacaoLocal reads the same line of
        ' the in-memory cand, so each step is checked in both places.
        Dim situacaoNaCentral = Function() controller.getCandidaturaByID(cand.Id).LinhasCandidatura.Single(Function(l) l.CodigoEscola = 1001).SitInfluenciaMoradaResidenciaEncEduc
        Dim situacaoLocal = Function() cand.LinhasCandidatura.Single(Function(l) l.CodigoEscola = 1001).SitInfluenciaMoradaResidenciaEncEduc

        ' Set, claim and remove run in this order and move the line from INFLUENTE to RECLAMADA to
        ' NAO, each call returning True.
        Assert.True(controller.SetAreaInfluenciaResidenciaEE(1001, 14, cand))
        Assert.Equal({SITUACAOINFLUENCIA.INFLUENTE, SITUACAOINFLUENCIA.INFLUENTE}, {situacaoLocal(), situacaoNaCentral()})
        Assert.True(controller.ReclamaAreaInfluenciaResidenciaEE(1001, 14, cand))
        Assert.Equal({SITUACAOINFLUENCIA.RECLAMADA, SITUACAOINFLUENCIA.RECLAMADA}, {situacaoLocal(), situacaoNaCentral()})
        Assert.True(controller.RemoveAreaInfluenciaEReclamacaoResidenciaEE(1001, 14, cand))
        Assert.Equal({SITUACAOINFLUENCIA.NAO, SITUACAOINFLUENCIA.NAO}, {situacaoLocal(), situacaoNaCentral()})
        ' The other school's line is left alone.
        Assert.Equal(SITUACAOINFLUENCIA.NAO, cand.LinhasCandidatura.Single(Function(l) l.CodigoEscola = 1002).SitInfluenciaMoradaResidenciaEncEduc)
    End Sub

    <Fact>
    Public Sub AreaDoTrabalhoVaiParaOAnoPedido()
        ' The school's line of another year comes first; the area is set for the year asked for.
        Envia(Candidatura("CC 20000003", "Trabalho", Linha(Agrupamento, 1001, 11), Linha(Agrupamento, 1001, 14, 2)))
        Dim cand = DaCentral("CC 20000003", 14)
        Dim controller As New CandidaturasController
        Assert.True(controller.SetAreaInfluenciaTrabalhoEE(1001, 14, cand))
        Assert.Equal(SITUACAOINFLUENCIA.INFLUENTE, controller.getCandidaturaByID(cand.Id).LinhasCandidatura.Single(Function(l) l.AnoCurricular = 14).SitInfluenciaMoradaTrabalhoEncEduc)
    End Sub

    <Fact>
    Public Sub DataDaUltimaImportacao()
        Dim controller As New CandidaturasController

        ' Year code 0 gives an empty text, and a year with no log gives "Importação não
        ' realizada".
        Assert.Equal("", controller.getLastImportDate(0))
        Assert.Equal("Importação não realizada", controller.getLastImportDate(1))
        ' Sends an import log for curricular year 1 to the central's RecebeLog route, which
        ' getLastImportDate(1) then reports.
        CentralCandidaturasService.EnviaCandidaturas(Municipio, AnoLetivoCentral, Agrupamento,
            New LogCandidaturas With {.CodigoAgrupamento = Agrupamento, .AnoLetivo = CStr(AnoLetivoCentral), .CodAnoCurricular = 1, .DescricaoDoLog = "importadas"}, "/api/candidaturas/RecebeLog", "teste")
        ' Only the start of the text, with today's date as dd-MM-yyyy, is checked.
        Assert.StartsWith("Última importação a " & Date.Now.ToString("dd-MM-yyyy"), controller.getLastImportDate(1))
    End Sub

End Class
