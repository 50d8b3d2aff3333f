Imports CentralMatriculas

' The pupils of a school who may be an applicant's siblings.
Public Class PesquisaIrmaosServiceTests

    ''' <summary>
    ''' The school's MISI code, stored as text on the school row whose key is 7; the searches take
    ''' this code, not the key.
    ''' </summary>
    Private Const Escola As Integer = 345678

    ''' <summary>
    ''' xUnit builds a new instance for each Fact, so this constructor runs before every test, and
    ''' Prepara runs ahead of the inserts.
    ''' </summary>
    Public Sub New()
        Prepara()
        Insere("D_EscolasAgrupamento", "PK_EscolaAgrupamento", 7, "CodigoEscolaMISI", Escola.ToString(), "NomeEscola", "EB da Luz")
        Insere("D_NomeAnoEscolar", "PK_NomeAnoEscolar", 6, "Designacao", "1.º Ano", "NomeAbreviadoParaTurma", "1")
        ' Classes 70 and 71 are in the same school and year group but in different school years,
        ' so only class 70 counts for 2024.
        Insere("M_Turma", "PK_Turma", 70, "FK_Escola", 7, "AnoLectivo", 2024, "Designacao", "1A", "FK_Ano", 6)
        Insere("M_Turma", "PK_Turma", 71, "FK_Escola", 7, "AnoLectivo", 2023, "Designacao", "1B", "FK_Ano", 6)
        ' Guardian 90 is linked to pupils 1 and 2, and the search finds her surname Gonçalves as
        ' "goncalves".
        Insere("D_EncarregadoEducacao", "PK_EncarregadoEducacao", 90, "Nome", "Maria Conceição Gonçalves")
        Aluno(1, 501, "João Pedro Araújo Ribeiro", 70, 1, 90)
        Aluno(2, 502, "Inês Sousa Lima", 70, 8, 90)
        ' Same surnames as pupil 1 but in class 71 (2023), so a 2024 search leaves this pupil out.
        Aluno(3, 503, "Tiago Araujo Ribeiro", 71, 1, Nothing)
        ' In the 2024 class with the right surnames, but situation 2 keeps this pupil out of the
        ' results.
        Aluno(4, 504, "Rita Araújo Ribeiro", 70, 2, Nothing)
    End Sub

    ''' <summary>
    ''' The enrolment key is 100 + id and the parents' names come from the id, so pupil 2 gets
    ''' enrolment 102, "Pai 2" and "Mãe 2"; a Nothing guardian leaves the enrolment without one.
    ''' </summary>
    Private Sub Aluno(id As Integer, processo As Integer, nome As String, turma As Integer, situacao As Integer, ee As Integer?)
        Insere("I_IdentAluno", "PK_IdentAluno", id, "NumeroProcesso", processo, "Nome", nome, "Pai", "Pai " & id, "Mae", "Mãe " & id)
        Insere("M_Matricula", "PK_Matricula", 100 + id, "FK_Aluno", id, "FK_Turma", turma, "FK_SituacaoDaMatricula", situacao, "FK_EncarregadoEducacao", ee)
    End Sub

    <Fact>
    Public Sub EncontraIrmaosDaEscolaNesseAnoPelosApelidos()
        ' "araujo ribeiro" matches "Araújo Ribeiro" whatever the accents and case; the pupil of
        ' another year and the one whose enrolment is void (situation 2) are left out.
        Dim porAluno = PesquisaIrmaosService.SearchForStudent(2024, Escola, {"araujo", "RIBEIRO"}.ToList(), New List(Of String))
        ' Pupil 2 has other surnames, pupil 3 is in another year and pupil 4's enrolment is void,
        ' so only pupil 1 remains.
        Dim irmao = Assert.Single(porAluno)
        Assert.Equal({"501", "João Pedro Araújo Ribeiro", "1A", "1.º Ano", "Maria Conceição Gonçalves", "6"}, {irmao.Processo.ToString(), irmao.Nome, irmao.Turma, irmao.Ano, irmao.EE, irmao.IdAno.ToString()})

        ' Through the guardian's surname too: both of her pupils, each once.
        Dim porEE = PesquisaIrmaosService.SearchForStudent(2024, Escola, {"Lima"}.ToList(), {"goncalves"}.ToList())
        ' Pupil 2 matches both by "Lima" and through the guardian, yet appears once, as does pupil
        ' 1.
        Assert.Equal({501, 502}, porEE.Select(Function(x) x.Processo).OrderBy(Function(x) x))
        ' Only the guardian's surname, none of the pupil's.
        Dim soEE = PesquisaIrmaosService.SearchForStudent(2024, Escola, New List(Of String), {"goncalves"}.ToList())
        Assert.Equal({501, 502}, soEE.Select(Function(x) x.Processo).OrderBy(Function(x) x))
    End Sub

    <Fact>
    Public Sub ObtemAlunoPeloProcesso()
        ' The pupil is looked up by process number, year and school code; the unknown school code
        ' 111111 yields Nothing.
        Dim aluno = PesquisaIrmaosService.GetStudent(502, 2024, Escola)
        Assert.Equal({"Inês Sousa Lima", "Pai 2", "Mãe 2"}, {aluno.Nome, aluno.Pai, aluno.Mae})
        Assert.Null(PesquisaIrmaosService.GetStudent(502, 2024, 111111))
    End Sub

    <Fact>
    Public Sub FicaComOsDoisUltimosApelidosCompridos()
        ' "da" is too short to count, so the last two long names are kept; "Ana da Silva" gives
        ' only "Silva", so the first name is not taken as a surname.
        Assert.Equal({"Silva", "Costa"}, PesquisaIrmaosService.GetListDoisApelidos("Ana Maria da Silva Costa"))
        Assert.Equal({"Silva"}, PesquisaIrmaosService.GetListDoisApelidos("Ana da Silva"))
    End Sub

End Class
