Imports CentralMatriculas

' The candidates tab's continuing pupils: the year's applications of pupils the group already has.
Public Class AlunosQueContinuamControllerTests

    ''' <summary>
    ''' The session's group, and also the group that every application line below asks for.
    ''' </summary>
    Private Const Agrupamento As Integer = 172251

    Public Sub New()
        Sessao(Agrupamento)
        ' One class of the central's school year. Every pupil below is enrolled in it, which makes
        ' them the group's current pupils.
        Insere("M_Turma", "PK_Turma", 80, "FK_Escola", 8, "AnoLectivo", AnoLetivoCentral, "Designacao", "A")
        ' Pupils of the level that applies for the 5th year (the 1st cycle, level 5).
        Aluno(1, 101, "Ana Doc", 1, "11111111", 100000001, Nothing)
        Aluno(2, 102, "Bia Nif", 3, "P-2", 222222222, Nothing)
        Aluno(3, 333, "Caio Processo", 3, "P-3", 100000003, Nothing)
        Aluno(4, 104, "Rui Lopes", 3, "P-4", 100000004, New Date(2014, 3, 2))
    End Sub

    ''' <summary>
    ''' Adds the pupil and an enrolment in class 80 whose key is 200 plus the id (id 3 gives
    ''' enrolment 203), with situation 1 and level 5.
    ''' </summary>
    Private Sub Aluno(id As Integer, processo As Integer, nome As String, tipoDoc As Integer, doc As String, nif As Integer, nascimento As Date?)
        Insere("I_IdentAluno", "PK_IdentAluno", id, "NumeroProcesso", processo, "Nome", nome, "Id_TipoDocIdent", tipoDoc, "OutroDocIdent", doc, "NFiscal", nif, "Nascimento", nascimento)
        Insere("M_Matricula", "PK_Matricula", 200 + id, "FK_Aluno", id, "FK_Turma", 80, "FK_SituacaoDaMatricula", 1, "FK_Nivel", 5)
    End Sub

    <Fact>
    Public Sub ReconheceOsAlunosDoAgrupamento()
        ' Each of the first four applications shares a different datum with one pupil. Ana's
        ' identifier digits begin with her document 11111111, Bia's identifier is her tax number,
        ' and Caio carries process 333. Rui's name differs from the record only in case and
        ' accent, and his record's birth date equals the one Candidatura gives every application.
        ' "Outro" matches no pupil.
        Dim porProcesso = Candidatura("CI 3", "Caio", Linha(Agrupamento, 2001, 9))
        porProcesso.Processo = 333
        Envia(Candidatura("CC 111111119ZZ2", "Ana", Linha(Agrupamento, 2001, 9)),
              Candidatura("222222222", "Bia", Linha(Agrupamento, 2001, 9)),
              porProcesso,
              Candidatura("AR 9", "rui lópes", Linha(Agrupamento, 2001, 9)),
              Candidatura("CC 99999999", "Outro", Linha(Agrupamento, 2001, 9)))

        Dim continuam = New AlunosQueContinuamController().GetAlunos(9)

        ' The names come from the applications, not from the pupils' records, hence the lower-case
        ' "rui lópes".
        Assert.Equal({"Ana", "Bia", "Caio", "rui lópes"}, continuam.Select(Function(c) c.NomeAluno).OrderBy(Function(n) n))
    End Sub

End Class
