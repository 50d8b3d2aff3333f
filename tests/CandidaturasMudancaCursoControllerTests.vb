Imports CentralMatriculas

' A secondary pupil's application for another course.
Public Class CandidaturasMudancaCursoControllerTests

    Private Const Agrupamento As Integer = 172254

    Public Sub New()
        Sessao(Agrupamento)
        ' After Sessao, the session's school year is set to the one before the central's (2018),
        ' the year whose enrolment is loaded.
        SessionHelper.AnoLetivo = AnoLetivoCentral - 1
        Insere("Escolas_MISI", "Cod_Escola", 5101, "Nome", "Escola Secundária do Vale", "Agrup_Id", Agrupamento)
        Insere("D_EscolasAgrupamento", "PK_EscolaAgrupamento", 12, "CodigoEscolaMISI", 5101, "NomeEscola", "ES do Vale", "Activa", True)
        ' Postal code "1000" with an empty CP3 is expected on the application as "1000-000".
        Insere("T_Codigos_Postais", "Id", 1, "Codigo", "1000", "CP3", "", "Localidade", "Lisboa")
        Insere("I_IdentAluno", "PK_IdentAluno", 11, "NumeroProcesso", 1100, "Nome", "Tiago Curso", "NFiscal", 123456789, "Residencia", "Rua C 3", "Id_Codigo_Postal", 1, "Nascimento", New Date(2008, 5, 4))
        ' The class's course 30 has internal code 301, the pupil's present course, which is
        ' refused below.
        Insere("M_Curso", "PK_Curso", 30, "Codigo_Interno", 301)
        Insere("M_Turma", "PK_Turma", 120, "FK_Escola", 12, "AnoLectivo", AnoLetivoCentral - 1, "Designacao", "10A", "FK_Curso", 30)
        ' The guardian's CP4 "1100" with an empty CP3 comes back as "1100-000", along with the
        ' residence "Rua D 4".
        Insere("D_EncarregadoEducacao", "PK_EncarregadoEducacao", 40, "Nome", "Rosa Curso", "Nif", "222333444", "CP4", "1100", "CP3", "", "Residencia", "Rua D 4", "Localidade", "Lisboa")
        Insere("M_Matricula", "PK_Matricula", 1200, "FK_Aluno", 11, "FK_Turma", 120, "FK_SituacaoDaMatricula", 1, "FK_EncarregadoEducacao", 40)
    End Sub

    <Fact>
    Public Sub RecusaProcessoEmFaltaAnoEmFaltaEProcessoDesconhecido()
        Dim controller As New CandidaturasMudancaCursoController
        ' A missing process, a missing year and the unknown process 9999 each give their own
        ' message.
        Assert.Equal("Número de processo em falta", controller.LoadProcesso(0, AnoLetivoCentral - 1, Municipio, "teste").Mensagem)
        Assert.Equal("Ano letivo em falta", controller.LoadProcesso(1100, 0, Municipio, "teste").Mensagem)
        Assert.Equal("Número de processo inválido", controller.LoadProcesso(9999, AnoLetivoCentral - 1, Municipio, "teste").Mensagem)
    End Sub

    <Fact>
    Public Sub CriaACandidaturaDoAlunoEEnviaOutroCurso()
        Dim controller As New CandidaturasMudancaCursoController

        ' With year 2018 and process 1100 the pupil is found, and the controller builds the
        ' application it exposes as Candidatura.
        Assert.True(controller.LoadProcesso(1100, AnoLetivoCentral - 1, Municipio, "teste").Sucesso)
        Dim candidatura = controller.Candidatura
        Assert.Equal({"123456789", "Tiago Curso", "1000-000", "Lisboa", "Rosa Curso", "1100-000", "Rua D 4"},
                     {candidatura.NumeroDeIdentificacao, candidatura.NomeAluno, candidatura.CodigoPostalAluno, candidatura.LocalidadeAluno,
                      candidatura.NomeEncEduc, candidatura.CodigoPostalResidenciaEncEduc, candidatura.MoaradaResidenciaEncEduc})
        ' The application's year is the next one (2019). The previous school is the class's school
        ' 12, given as its MISI code 5101, and the group and municipality are the session's.
        Assert.Equal({1100, AnoLetivoCentral, 5101, Agrupamento, Municipio}, {candidatura.Processo, candidatura.AnoLetivo, candidatura.CodigoEscolaAnoAnterior, candidatura.CodigoAgrupamentoAnoAnterior, candidatura.CodigoMunicipio})

        ' Course 301 is the one the pupil already has, so this send fails.
        Dim mesmoCurso = controller.AtribuirCursoEEnviar(301, "Ciências e Tecnologias", New List(Of String), 5101)
        Assert.False(mesmoCurso.Sucesso)
        ' Course 302 with one subject is sent, and the message counts one application sent.
        Dim outroCurso = controller.AtribuirCursoEEnviar(302, "Línguas e Humanidades", {"Geografia A"}.ToList(), 5101)
        Assert.Equal("Candidaturas enviadas com sucesso : 1", outroCurso.Mensagem)

        ' The application is found in the central under curricular year code 14, with a single
        ' line for course 302 at school 5101.
        Dim naCentral = New CandidaturasController().getCandidaturas(14).Single(Function(c) c.NumeroDeIdentificacao = "123456789")
        Dim linha = Assert.Single(naCentral.LinhasCandidatura)
        Assert.Equal({302, 5101, 14}, {linha.CodigoCurso, linha.CodigoEscola, linha.AnoCurricular})
    End Sub

End Class
