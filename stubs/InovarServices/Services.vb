' Stand-in for the suite's InovarServices library: the services of the pupils' records that the
' program calls (enrolment and class of a pupil, the course of an enrolment, the guardian, the
' guardian's enrolment questionnaire, school-year names, document types and text helpers). Each
' member reads the suite's MariaDB through InovarMais.Core.SQL, values as parameters.
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports InovarMais.Core
Imports InovarMais.Core.Extensions
Imports InovarMais.Core.Extensions.Data
Imports InovarMais.Core.Shared
Imports MySqlConnector

Namespace InovarServices

    ''' <summary>A pupil's enrolment (M_Matricula) in a school year with its class (M_Turma).</summary>
    Public Class DTOMatriculaTurma
        Public Property Pk_Matricula As Integer
        ''' <summary>The class's school of the group (D_EscolasAgrupamento).</summary>
        Public Property Fk_Escola As Integer
        ''' <summary>The pupil has an individual education programme (M_Matricula.Cei).</summary>
        Public Property CEI As Boolean
        ''' <summary>The pupil reduces the size of the class (M_Matricula.ReduzTurma).</summary>
        Public Property RedutorTurma As Boolean
    End Class

    ''' <summary>A guardian (D_EncarregadoEducacao); PK_EncarregadoEducacao is 0 when there is none.</summary>
    Public Class DTOEncarregadoEducacao
        Public Property PK_EncarregadoEducacao As Integer
        Public Property Nome As String = ""
        Public Property Nif As String = ""
        Public Property CP4 As String = ""
        Public Property CP3 As String = ""
        Public Property Residencia As String = ""
        Public Property Localidade As String = ""
    End Class

    ''' <summary>The school years' names (D_NomeAnoEscolar).</summary>
    Public Class NomeAnoEscolarService

        ''' <summary>The short name a class of this school year carries before its letter ("7" for "7.º Ano"); "" for an unknown year.</summary>
        Public Shared Function GetNomeAnoAbreviadoTurma(idAno As Integer) As String
            Return SQL.Q(BdItem.Ident,
                         "SELECT NomeAbreviadoParaTurma FROM D_NomeAnoEscolar WHERE PK_NomeAnoEscolar = @ano",
                         New MySqlParameter("@ano", idAno)).FirstCell("")
        End Function

    End Class

End Namespace

Namespace InovarServices.GLOBAL_

    ''' <summary>The outcome of an operation: whether it succeeded and a message for the user.</summary>
    Public Class ResultadoOperacao
        Public Property Sucesso As Boolean
        Public Property Mensagem As String = ""

        Public Sub New()
        End Sub

        Public Sub New(sucesso As Boolean, mensagem As String)
            Me.Sucesso = sucesso
            Me.Mensagem = mensagem
        End Sub
    End Class

    ''' <summary>Helpers on text and values, and the lists of the identification database.</summary>
    Public Class UtilService

        ''' <summary>Words that stay in lower case inside a name ("Maria da Silva").</summary>
        Private Shared ReadOnly particulas As New HashSet(Of String)({"a", "e", "o", "da", "das", "de", "do", "dos", "d'", "del", "van", "von"})

        ''' <summary>
        ''' Each word with its first letter in upper case and the rest in lower case, the particles
        ''' of names in lower case unless first, spaces collapsed: "JOÃO DA  SILVA" gives
        ''' "João da Silva". Nothing gives "".
        ''' </summary>
        Public Shared Function ToProperCase(text As String) As String
            If String.IsNullOrWhiteSpace(text) Then Return ""
            Dim textInfo = CultureInfo.InvariantCulture.TextInfo
            Dim palavras = Regex.Split(text.Trim(), "\s+").Select(Function(p) p.ToLowerInvariant()).ToArray()
            For i = 0 To palavras.Length - 1
                If i > 0 AndAlso particulas.Contains(palavras(i)) Then Continue For
                palavras(i) = textInfo.ToTitleCase(palavras(i))
            Next
            Return String.Join(" ", palavras)
        End Function

        ''' <summary>
        ''' The text as compared: without accents, in upper case, trimmed, inner spaces collapsed to
        ''' one: " Conceição  Gonçalves" gives "CONCEICAO GONCALVES". Nothing gives "".
        ''' </summary>
        Public Function NormComp(text As String) As String
            If text Is Nothing Then Return ""
            Return Regex.Replace(text.StripAccents(), "\s+", " ").Trim().ToUpperInvariant()
        End Function

        ''' <summary>The value as T; defaultValue when it is Nothing, DBNull or does not convert.</summary>
        Public Function TryGetValue(Of T)(value As Object, defaultValue As T) As T
            If value Is Nothing OrElse IsDBNull(value) Then Return defaultValue
            Try
                Return CTypeDynamic(Of T)(value)
            Catch ex As Exception When TypeOf ex Is InvalidCastException OrElse TypeOf ex Is FormatException OrElse TypeOf ex Is OverflowException
                Return defaultValue
            End Try
        End Function

        ''' <summary>The identity-document types (D_TipoDocIdent), columns PKTipoIdent and TipoIdent, by code.</summary>
        Public Function DaTipoIdentificacao() As DataTable
            Return SQL.Q(BdItem.Ident, "SELECT PK_TipoDocIdent AS PKTipoIdent, TipoDocIdent AS TipoIdent FROM D_TipoDocIdent ORDER BY PK_TipoDocIdent")
        End Function

    End Class

End Namespace

Namespace InovarServices.EnsinoBasico

    ''' <summary>Enrolments (M_Matricula) of basic and secondary education.</summary>
    Public Class MatriculaService

        ''' <summary>An enrolment with its class and the class's course (M_Turma.FK_Curso, a row of M_Curso).</summary>
        Public Class MatriculaAlunoCurso
            Public Property fkCurso As Integer
        End Class

        ''' <summary>The enrolment's pupil, class and course; Nothing for an unknown enrolment.</summary>
        Public Function GetAlunoCurso(idMatricula As Integer) As MatriculaAlunoCurso
            Dim rows = SQL.Q(BdItem.Basico,
                             "SELECT t.FK_Curso " &
                             "FROM M_Matricula m JOIN M_Turma t ON t.PK_Turma = m.FK_Turma " &
                             "WHERE m.PK_Matricula = @matricula",
                             New MySqlParameter("@matricula", idMatricula)).Rows
            If rows.Count = 0 Then Return Nothing
            Return New MatriculaAlunoCurso With {
                .fkCurso = rows(0).Try("FK_Curso", 0)}
        End Function

        ''' <summary>The guardian of this key; one with PK_EncarregadoEducacao 0 and empty texts when there is none.</summary>
        Public Function DaDadosEncarregadoEducacao(idEncarregadoEducacao As Integer) As DTOEncarregadoEducacao
            Dim rows = SQL.Q(BdItem.Ident,
                             "SELECT PK_EncarregadoEducacao, Nome, Nif, CP4, CP3, Residencia, Localidade " &
                             "FROM D_EncarregadoEducacao WHERE PK_EncarregadoEducacao = @ee",
                             New MySqlParameter("@ee", idEncarregadoEducacao)).Rows
            If rows.Count = 0 Then Return New DTOEncarregadoEducacao
            Dim row = rows(0)
            Return New DTOEncarregadoEducacao With {
                .PK_EncarregadoEducacao = row.Try("PK_EncarregadoEducacao", 0),
                .Nome = row.Try("Nome"),
                .Nif = row.Try("Nif"),
                .CP4 = row.Try("CP4"),
                .CP3 = row.Try("CP3"),
                .Residencia = row.Try("Residencia"),
                .Localidade = row.Try("Localidade")}
        End Function

        ''' <summary>The key of the pupil's enrolment in a class of that school year (the latest one), or 0 when there is none.</summary>
        Public Function DaIDMatriculaPeloAnoLectivo(idAluno As Integer, anoLectivo As Integer) As Integer
            Return SQL.Q(BdItem.Basico,
                         "SELECT m.PK_Matricula FROM M_Matricula m JOIN M_Turma t ON t.PK_Turma = m.FK_Turma " &
                         "WHERE m.FK_Aluno = @aluno AND t.AnoLectivo = @ano " &
                         "ORDER BY m.DataMatricula DESC, m.PK_Matricula DESC LIMIT 1",
                         New MySqlParameter("@aluno", idAluno),
                         New MySqlParameter("@ano", anoLectivo)).FirstCell(0)
        End Function

    End Class

    ''' <summary>A pupil's enrolment and class as the enrolment screens show them.</summary>
    Public Class MatriculasNovoLayoutService

        ''' <summary>
        ''' The pupil's enrolment in a class of that school year with its class; of several, a
        ''' valid one (situations 1, 6 and 8) before others, then the latest. Nothing when the
        ''' pupil has none that year.
        ''' </summary>
        Public Function DaMatriculaETurma(idAluno As Integer, anoLetivo As Integer) As DTOMatriculaTurma
            Dim rows = SQL.Q(BdItem.Basico,
                             "SELECT m.PK_Matricula, m.Cei, m.ReduzTurma, t.FK_Escola " &
                             "FROM M_Matricula m JOIN M_Turma t ON t.PK_Turma = m.FK_Turma " &
                             "WHERE m.FK_Aluno = @aluno AND t.AnoLectivo = @ano " &
                             "ORDER BY CASE WHEN m.FK_SituacaoDaMatricula IN (1, 6, 8) THEN 0 ELSE 1 END, " &
                             "m.DataMatricula DESC, m.PK_Matricula DESC LIMIT 1",
                             New MySqlParameter("@aluno", idAluno),
                             New MySqlParameter("@ano", anoLetivo)).Rows
            If rows.Count = 0 Then Return Nothing
            Dim row = rows(0)
            Return New DTOMatriculaTurma With {
                .Pk_Matricula = row.Try("PK_Matricula", 0),
                .Fk_Escola = row.Try("FK_Escola", 0),
                .CEI = row.Try("Cei", 0) <> 0,
                .RedutorTurma = row.Try("ReduzTurma", 0) <> 0}
        End Function

    End Class

End Namespace

Namespace InovarServices.MatriculaQuestionarios

    ''' <summary>
    ''' The guardian's answers to the enrolment questionnaire (Q_MatriculaDadosExtraEE): home and
    ''' work address, each postal code as written ("1000-001 Lisboa"). Empty texts where nothing
    ''' was answered.
    ''' </summary>
    Public Class DTORegistoDadosEE
        Public Property Morada As String = ""
        Public Property CodPostal As String = ""
        Public Property MoradaTrabalho As String = ""
        Public Property CodPostalTrabalho As String = ""
    End Class

    Public Class MatriculasDadosExtra_Service

        ''' <summary>
        ''' The guardian's questionnaire of the pupil's enrolment in that school year (the latest
        ''' answered); one with empty texts when there is none.
        ''' </summary>
        Public Shared Function GetRegistoDadosEE(idAluno As Integer, anoLetivo As Integer) As DTORegistoDadosEE
            Dim rows = SQL.Q(BdItem.Basico,
                             "SELECT Morada, CodPostal, MoradaTrabalho, CodPostalTrabalho FROM Q_MatriculaDadosExtraEE " &
                             "WHERE FK_Aluno = @aluno AND AnoLetivo = @ano ORDER BY PK_MatriculaDadosExtraEE DESC LIMIT 1",
                             New MySqlParameter("@aluno", idAluno),
                             New MySqlParameter("@ano", anoLetivo)).Rows
            Dim registo As New DTORegistoDadosEE
            If rows.Count = 0 Then Return registo
            registo.Morada = rows(0).Try("Morada")
            registo.CodPostal = rows(0).Try("CodPostal")
            registo.MoradaTrabalho = rows(0).Try("MoradaTrabalho")
            registo.CodPostalTrabalho = rows(0).Try("CodPostalTrabalho")
            Return registo
        End Function

    End Class

End Namespace
