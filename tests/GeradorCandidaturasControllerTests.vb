Imports CentralMatriculas
Imports ClosedXML.Excel

' The portal's spreadsheet of applications, read and sent to the central.
Public Class GeradorCandidaturasControllerTests

    Private Const Agrupamento As Integer = 172255

    ''' <summary>
    ''' Header row of the sheet. Each data row in Folha is matched to these names by position: 11
    ''' applicant columns, then four blocks of code, name, level and year, one block per preference,
    ''' 27 columns in all.
    ''' </summary>
    Private Shared ReadOnly colunas As String() = {"N Processo", "Estado Atual da Matricula", "Matricula fora de prazo", "Tipo Relacao", "Nome Completo EE",
        "Endereco Residencia EE", "Nome Completo Aluno", "Tipo Documento", "Nr de Documento", "Nascimento Aluno", "Endereco Aluno",
        "Codigo Escola DGRHE 1", "Nome Escola 1", "Nivel Ensino 1", "Ano Tipo Grau 1",
        "Codigo Escola DGRHE 2", "Nome Escola 2", "Nivel Ensino 2", "Ano Tipo Grau 2",
        "Codigo Escola DGRHE 3", "Nome Escola 3", "Nivel Ensino 3", "Ano Tipo Grau 3",
        "Codigo Escola DGRHE 4", "Nome Escola 4", "Nivel Ensino 4", "Ano Tipo Grau 4"}

    ''' <summary>
    ''' xUnit builds a new instance for every fact, so each test gets this session and these rows.
    ''' Schools 5201 (this group) and 5202 (group 171000) are public and 6201 is private. Course 3
    ''' spans curricular years 5 to 13.
    ''' </summary>
    Public Sub New()
        Sessao(Agrupamento)
        Insere("Escolas_MISI", "Cod_Escola", 5201, "Nome", "Escola Básica do Rio", "Agrup_Id", Agrupamento)
        Insere("Escolas_MISI", "Cod_Escola", 5202, "Nome", "Escola Básica do Monte", "Agrup_Id", 171000)
        Insere("EscolasPrivado_MISI", "Codigo", 6201, "Designacao", "Colégio da Ponte")
        Insere("CentralCursos", "Codigo", 3, "Nome", "Ensino Básico", "AnoCurricularInicial", 5, "AnoCurricularFinal", 13)
    End Sub

    ''' <summary>
    ''' Ana chooses a public school by code, one by name only and a private school; Rui's guardian
    ''' is his grandmother, who lives elsewhere; Teo applies for the 10th year only.
    ''' </summary>
    Private Shared Function Folha(estadoDaAna As String, Optional colegioDaAna As String = "8888") As String
        Return EscreveFolha({
                colunas,
                New String() {"P-1", estadoDaAna, "Não", "Pai", "João Rio", "Rua A 1", "Ana Rio", "Cartão de Cidadão", "12345678", "2015-03-02", "Rua A 1",
                 "5201", "Escola Básica do Rio", "Básico", "5", "7777", "escola basica do monte", "Básico", "5", colegioDaAna, "Colégio da Ponte", "Básico", "5", "", "", "", ""},
                New String() {"P-2", "Ativa", "Não", "Avó", "Maria Longe", "Avenida do Norte 99, Porto", "Rui Longe", "Passaporte", "X1", "2015-06-07", "Rua B 2",
                 "5201", "Escola Básica do Rio", "Básico", "5", "", "", "", "", "", "", "", "", "", "", "", ""},
                New String() {"P-3", "Ativa", "Não", "Mãe", "Lia Alto", "Rua E 5", "Teo Alto", "Cartão de Cidadão", "87654321", "2009-01-02", "Rua E 5",
                 "5203", "Escola Secundária do Alto", "Secundário", "10", "", "", "", "", "", "", "", "", "", "", "", ""}})
    End Function

    ''' <summary>The portal's spreadsheet with these rows (the first one the column names), in a new file; its path.</summary>
    Friend Shared Function EscreveFolha(registos As String()()) As String
        ' A GUID makes each path unique, so the several sheets one test writes never overwrite
        ' each other. The files are left in the temp folder.
        Dim caminho = IO.Path.Combine(IO.Path.GetTempPath(), "portal-" & Guid.NewGuid().ToString() & ".xlsx")
        Using livro As New XLWorkbook()
            Dim planilha = livro.Worksheets.Add("Candidaturas")
            ' Array indices start at 0 and sheet cells start at 1, so row 0, the header, lands on
            ' sheet row 1.
            For r = 0 To registos.Length - 1
                For c = 0 To registos(r).Length - 1
                    ' Each value is written as the string it is in the array, including the birth
                    ' dates.
                    planilha.Cell(r + 1, c + 1).SetValue(registos(r)(c))
                Next
            Next
            livro.SaveAs(caminho)
        End Using
        Return caminho
    End Function

    ''' <summary>
    ''' A new controller is built on every call with an empty list of existing applications.
    ''' Curricular year 9 is also the key that getCandidaturas(9) reads back. The returned text is
    ''' the controller's result message, which the tests compare.
    ''' </summary>
    Private Shared Function Importa(caminho As String) As String
        Dim controller As New GeradorCandidaturasController(AnoLetivoCentral, Municipio, Agrupamento, 9, "teste", New List(Of InovarSisoDal.CentralCandidaturas.CandidaturaCab))
        Return controller.ProcessarEEnviarCandidaturasXLSX(Nothing, caminho)
    End Function

    <Fact>
    Public Sub EnviaAsCandidaturasDaFolhaUmaVez()
        ' Two of the three rows are sent; Teo's is not.
        Assert.Equal("Candidaturas enviadas com sucesso : 2", Importa(Folha("Ativa")))

        Dim naCentral = New CandidaturasController().getCandidaturas(9)
        Dim ana = naCentral.Single(Function(c) c.NumeroDeIdentificacao = "CC 12345678")
        ' Each line is "order:school:group". 5201 takes this group, 5202 (found by name) takes
        ' 171000, and the private school's group equals its own code, 6201.
        Assert.Equal({"1:5201:" & Agrupamento, "2:5202:171000", "3:6201:6201"}, ana.LinhasCandidatura.OrderBy(Function(l) l.OrdemPreferencia).Select(Function(l) $"{l.OrdemPreferencia}:{l.CodigoEscola}:{l.CodigoAgrupamento}"))
        Assert.True(ana.ImportadaDoPortal)
        Assert.False(ana.EncarregadoDelegadoNaoResidente)
        ' Rui's guardian is his grandmother, with an address different from his, and she is
        ' flagged as non-resident. Ana's father shares her address.
        Assert.True(naCentral.Single(Function(c) c.NumeroDeIdentificacao = "PA X1").EncarregadoDelegadoNaoResidente)
        Assert.StartsWith("Última importação a", New CandidaturasController().getLastImportDate(9))

        ' The same sheet again brings nothing new.
        Assert.Equal("Não existem candidaturas a enviar.", Importa(Folha("Ativa")))

        ' Ana drops her third choice: her application goes again.
        Assert.Equal("Candidaturas enviadas com sucesso : 1", Importa(Folha("Ativa", "")))

        ' A row marked deleted takes its application out of the central.
        Importa(Folha("Eliminado"))
        ' Re-importing with the state "Eliminado" removes the application, so it no longer appears
        ' in the list.
        Assert.DoesNotContain(New CandidaturasController().getCandidaturas(9), Function(c) c.NumeroDeIdentificacao = "CC 12345678")
    End Sub

    <Fact>
    Public Sub EscolaPrivadaAnteriorDeCodigoNaoNumerico()
        ' A private school whose code is not a number, found through the extra column "Nome Escola
        ' Sit Anterior" added after the 27 standard ones. The data row therefore has 28 values.
        Insere("EscolasPrivado_MISI", "Codigo", "CP-9", "Designacao", "Colégio do Largo")
        Dim folha = EscreveFolha({colunas.Concat({"Nome Escola Sit Anterior"}).ToArray(),
                New String() {"P-4", "Ativa", "Não", "Mãe", "Sara Largo", "Rua F 6", "Leo Largo", "Cartão de Cidadão", "11223344", "2015-04-05", "Rua F 6",
                 "5201", "Escola Básica do Rio", "Básico", "5", "", "", "", "", "", "", "", "", "", "", "", "", "Colégio do Largo"}})
        ' The test only asserts that the row is sent despite the non-numeric code.
        Assert.Equal("Candidaturas enviadas com sucesso : 1", Importa(folha))
    End Sub

End Class
