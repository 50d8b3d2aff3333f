' Looks up students enrolled in a given school year, either by surnames or by a single key, and
' returns them as Irmao records. Each lookup queries the basic-education database and, when
' SubSistema.TemProfissional(False) is true, an equivalent query against the vocational database.
' The resulting DataTables are merged before mapping. Student, year and guardian data are joined
' from tables in the identification database, whose name SQL.GetBdName(BdItem.Ident) prefixes into
' each query. GetListDoisApelidos produces the kind of surname list that SearchForStudent takes as
' input.
Imports InovarMais.Core
Imports InovarMais.Core.Extensions
Imports InovarMais.Core.Extensions.Data
Imports InovarMais.Core.Shared
Imports InovarServices

Public Class PesquisaIrmaosService

    ''' <summary>
    ''' One enrolment row flattened for callers: student, class, school year and family names. All
    ''' three lookups fill it the same way, except for the source of IdAno.
    ''' </summary>
    Public Class Irmao
        Public Property Processo As Integer
        Public Property Nome As String
        Public Property IdMatricula As Integer
        Public Property IdAluno As Integer
        Public Property Turma As String
        Public Property Ano As String
        Public Property AnoAbreviado As String
        Public Property Pai As String
        Public Property Mae As String
        ''' <summary>
        ''' Guardian name, which comes from a left join, so students without a linked guardian still
        ''' produce a row.
        ''' </summary>
        Public Property EE As String
        ''' <summary>
        ''' Year id. It is read from FK_Ano or Pk_NomeAnoEscolar, which hold the same value because
        ''' the queries join on FK_Ano = PK_NomeAnoEscolar.
        ''' </summary>
        Public Property IdAno As Integer
    End Class


    ''' <summary>
    ''' Drops words of three letters or fewer, such as short particles and short given names, and
    ''' keeps the last two remaining words. For example, "Ana Maria da Silva Costa" leaves Maria,
    ''' Silva and Costa, and returns Silva and Costa. Empty pieces from double spaces are dropped by
    ''' the same length rule.
    ''' </summary>
    Public Shared Function GetListDoisApelidos(nome As String) As List(Of String)
        Dim apelidos = nome.Split(" "c).ToList
        apelidos.RemoveAll(Function(x) x.Length <= 3)

        ' With fewer than two words left, Skip gets a count of zero or less and skips nothing, so
        ' zero or one surname is returned.
        Return apelidos.Skip(apelidos.Count - 2).Take(2).ToList()
    End Function

    Public Shared Function SearchForStudent(anoLetivo As Integer, codEscola As Integer, apelidosAluno As List(Of String), apelidosEE As List(Of String)) As List(Of Irmao)
        Dim res As DataTable
        ' Translates the external school code into the internal school id that the class table
        ' references. Only the first matching row is used.
        Dim idEscola = SQL.Q(BdItem.Ident, $"select PK_EscolaAgrupamento from D_EscolasAgrupamento where CodigoEscolaMISI = {codEscola}").FirstCell(0)

        ' The doubled braces survive interpolation as a literal {0}, which FormatWith later fills
        ' with one name filter per pass. The same template is therefore reused for every pass.
        Dim query = $"select numeroprocesso, pai, mae, i.Nome, ee.nome NomeEE, FK_Ano, PK_Matricula, PK_IdentAluno, d.Designacao Ano, d.NomeAbreviadoParaTurma, M_Turma.Designacao Turma, d.Pk_NomeAnoEscolar from M_Matricula join M_Turma on fk_turma = PK_Turma join {SQL.GetBdName(BdItem.Ident)}.dbo.I_IdentAluno i on FK_Aluno = PK_IdentAluno join {SQL.GetBdName(BdItem.Ident)}.dbo.D_NomeAnoEscolar d on FK_Ano = PK_NomeAnoEscolar left join {SQL.GetBdName(BdItem.Ident)}.dbo.D_EncarregadoEducacao ee on FK_EncarregadoEducacao = PK_EncarregadoEducacao where AnoLectivo = {anoLetivo} and FK_SituacaoDaMatricula in (1, 8, 6) and M_Turma.FK_Escola = {idEscola} and ({{0}}) "
        ' With no student surname the first pass (here and in the vocational query) matches no one.
        Dim likeApelidoAluno As String = "1 = 0"
        ' An empty string here means the guardian-name pass is skipped entirely.
        Dim likeNomeEE As String = ""

        If apelidosAluno.Any() Then
            Dim apelidosLike As New List(Of String)
            For Each item In apelidosAluno
                ' Each surname is trimmed, stripped of accents and has single quotes doubled so it
                ' stays inside the SQL literal. The collation makes the LIKE case- and
                ' accent-insensitive on the database side too.
                apelidosLike.Add($" CONVERT(varchar(500), i.Nome) COLLATE Cyrillic_General_CI_AI like '%{item.Trim.StripAccents.Replace("'", "''")}%'")
            Next
            ' AND requires every given surname to appear somewhere in the student's name.
            likeApelidoAluno = String.Join(" and ", apelidosLike)
        End If

        If apelidosEE.Any() Then
            Dim apelidosLike As New List(Of String)
            For Each item In apelidosEE
                apelidosLike.Add($" CONVERT(varchar(500), ee.nome) COLLATE Cyrillic_General_CI_AI like '%{item.Trim.StripAccents.Replace("'", "''")}%'")
            Next
            ' Same rule against the guardian's name: every guardian surname must appear in it.
            likeNomeEE = String.Join(" and ", apelidosLike)
        End If

        'Por último, vamos checkar se temos para o nome ou nome ee
        Dim likeQuery = ""
        ' The broadest pass matches the student's name against any single surname, whether from
        ' the student or the guardian list.
        If apelidosEE.Any OrElse apelidosAluno.Any Then
            ' The lists are cloned so that AddRange does not grow the caller's apelidosAluno list.
            Dim apelidosLikeTotais = apelidosAluno.DeepClone()
            apelidosLikeTotais.AddRange(apelidosEE.DeepClone)
            Dim apelidosLike As New List(Of String)
            For Each item In apelidosLikeTotais
                apelidosLike.Add($" CONVERT(varchar(500), i.Nome) COLLATE Cyrillic_General_CI_AI like '%{item.Trim.StripAccents.Replace("'", "''")}%'")
            Next
            likeQuery = String.Join(" or ", apelidosLike)
        End If

        ' This pass always runs. Later passes are merged into this table, so their rows follow
        ' these.
        res = SQL.Q(BdItem.Basico, query.FormatWith(likeApelidoAluno))
        If Not String.IsNullOrEmpty(likeNomeEE) Then
            Dim res2 = SQL.Q(BdItem.Basico, query.FormatWith(likeNomeEE))
            ' The merge adds the second result to the first. A student found by several passes can
            ' appear more than once until the loop below discards repeats.
            res.Merge(res2)
        End If
        If Not String.IsNullOrEmpty(likeQuery) Then
            Dim res2 = SQL.Q(BdItem.Basico, query.FormatWith(likeQuery))
            res.Merge(res2)
        End If

        If SubSistema.TemProfissional(False) Then
            ' The vocational schema reaches the enrolment through class offer, shift and enrolment
            ' line. It names the status, school and guardian columns differently, so only the
            ' query text changes, not the filter logic.
            query = $"select numeroprocesso, pai, mae, i.Nome, ee.nome NomeEE, FK_Ano, PK_Matricula, PK_IdentAluno, d.Designacao Ano, d.NomeAbreviadoParaTurma, M_Turma.Designacao Turma, d.Pk_NomeAnoEscolar  from m_turma  join M_OfertaCurricular on PK_Turma = FK_Turma  join M_OfertaTurno on PK_OfertaCurricular = FK_OfertaCurricular  join M_LinhaMatricula on PK_OfertaTurno = FK_OfertaTurno  join M_Matricula on FK_Matricula = PK_Matricula join {SQL.GetBdName(BdItem.Ident)}.dbo.I_IdentAluno i on FK_Aluno = PK_IdentAluno join {SQL.GetBdName(BdItem.Ident)}.dbo.D_NomeAnoEscolar d on FK_Ano = PK_NomeAnoEscolar left join {SQL.GetBdName(BdItem.Ident)}.dbo.D_EncarregadoEducacao ee on EncarregadoEducacao = PK_EncarregadoEducacao where AnoLectivo = {anoLetivo} and FK_SituacaoMatricula in (1, 8, 6) and M_Turma.FK_EscolaAgrupamento = {idEscola} and ({{0}}) "

            ' The inputs are unchanged, so these filters come out identical to the ones built
            ' above. likeNomeEE keeps its earlier value when there are no guardian surnames.
            If apelidosAluno.Any() Then
                Dim apelidosLike As New List(Of String)
                For Each item In apelidosAluno
                    apelidosLike.Add($" CONVERT(varchar(500), i.Nome) COLLATE Cyrillic_General_CI_AI like '%{item.Trim.StripAccents.Replace("'", "''")}%'")
                Next
                likeApelidoAluno = String.Join(" and ", apelidosLike)
            End If

            If apelidosEE.Any() Then
                Dim apelidosLike As New List(Of String)
                For Each item In apelidosEE
                    apelidosLike.Add($" CONVERT(varchar(500), ee.nome) COLLATE Cyrillic_General_CI_AI like '%{item.Trim.StripAccents.Replace("'", "''")}%'")
                Next
                likeNomeEE = String.Join(" and ", apelidosLike)
            End If

            'Por último, vamos checkar se temos para o nome ou nome ee
            likeQuery = ""
            If apelidosEE.Any OrElse apelidosAluno.Any Then
                Dim apelidosLikeTotais = apelidosAluno.DeepClone()
                apelidosLikeTotais.AddRange(apelidosEE.DeepClone)
                Dim apelidosLike As New List(Of String)
                For Each item In apelidosLikeTotais
                    apelidosLike.Add($" CONVERT(varchar(500), i.Nome) COLLATE Cyrillic_General_CI_AI like '%{item.Trim.StripAccents.Replace("'", "''")}%'")
                Next
                likeQuery = String.Join(" or ", apelidosLike)
            End If

            ' Vocational rows are appended after all basic rows.
            res.Merge(SQL.Q(BdItem.Profissional, query.FormatWith(likeApelidoAluno)))
            If Not String.IsNullOrEmpty(likeNomeEE) Then
                Dim res2 = SQL.Q(BdItem.Profissional, query.FormatWith(likeNomeEE))
                res.Merge(res2)
            End If
            If Not String.IsNullOrEmpty(likeQuery) Then
                Dim res2 = SQL.Q(BdItem.Profissional, query.FormatWith(likeQuery))
                res.Merge(res2)
            End If
        End If

        ' Only the first row seen for each IdAluno becomes an Irmao. Because of the merge order, a
        ' student matched in both subsystems keeps the basic-education data.
        Dim irmaos As New List(Of Irmao)
        'Vamos agora validar quem existe naquela escola
        For Each row As DataRow In res.Rows
            'Se já adicionamos, prosseguimos
            If irmaos.Any(Function(x) x.IdAluno = row.Try("PK_IdentAluno", 0)) Then Continue For


            Dim novoIrmao As New Irmao
            novoIrmao.Processo = row.Try("numeroprocesso", 0)
            novoIrmao.Nome = row.Try("Nome")
            novoIrmao.IdMatricula = row.Try("PK_Matricula", 0)
            novoIrmao.IdAluno = row.Try("PK_IdentAluno", 0)
            novoIrmao.Turma = row.Try("Turma")
            novoIrmao.Ano = row.Try("Ano")
            novoIrmao.AnoAbreviado = row.Try("NomeAbreviadoParaTurma")
            novoIrmao.Pai = row.Try("pai")
            novoIrmao.Mae = row.Try("mae")
            novoIrmao.EE = row.Try("NomeEE")
            novoIrmao.IdAno = row.Try("FK_Ano", 0)
            irmaos.Add(novoIrmao)
        Next

        ' Returns an empty list when no pass matched anything.
        Return irmaos

    End Function

    ''' <summary>
    ''' Finds one student by process number within a school and year. Returns Nothing when the
    ''' school code is unknown or no enrolment matches.
    ''' </summary>
    Public Shared Function GetStudent(processo As Integer, anoLetivo As Integer, codEscola As Integer) As Irmao
        Dim res As DataTable
        ' Distinct collects every school id sharing the code, and the query below filters with an
        ' IN list over all of them.
        Dim idEscola = SQL.Q(BdItem.Ident, $"select PK_EscolaAgrupamento from D_EscolasAgrupamento where CodigoEscolaMISI = {codEscola}").Distinct("PK_EscolaAgrupamento")

        ' Stops before building an IN list with nothing in it.
        If Not idEscola.Any Then
            Return Nothing
        End If

        Dim query = $"select numeroprocesso, pai, mae, i.Nome, ee.nome NomeEE, PK_Matricula, PK_IdentAluno, FK_Ano, d.Designacao Ano, d.NomeAbreviadoParaTurma, M_Turma.Designacao Turma from M_Matricula join M_Turma on fk_turma = PK_Turma join {SQL.GetBdName(BdItem.Ident)}.dbo.I_IdentAluno i on FK_Aluno = PK_IdentAluno join {SQL.GetBdName(BdItem.Ident)}.dbo.D_NomeAnoEscolar d on FK_Ano = PK_NomeAnoEscolar left join {SQL.GetBdName(BdItem.Ident)}.dbo.D_EncarregadoEducacao ee on FK_EncarregadoEducacao = PK_EncarregadoEducacao where AnoLectivo = {anoLetivo} and FK_SituacaoDaMatricula in (1, 8, 6) and M_Turma.FK_Escola in ({String.Join(", ", idEscola)})  and numeroprocesso = {processo}"
        res = SQL.Q(BdItem.Basico, query)

        If SubSistema.TemProfissional(False) Then
            query = $"select numeroprocesso, pai, mae, i.Nome, ee.nome NomeEE, PK_Matricula, PK_IdentAluno, FK_Ano, d.Designacao Ano, d.NomeAbreviadoParaTurma, M_Turma.Designacao Turma  from m_turma  join M_OfertaCurricular on PK_Turma = FK_Turma  join M_OfertaTurno on PK_OfertaCurricular = FK_OfertaCurricular  join M_LinhaMatricula on PK_OfertaTurno = FK_OfertaTurno  join M_Matricula on FK_Matricula = PK_Matricula join {SQL.GetBdName(BdItem.Ident)}.dbo.I_IdentAluno i on FK_Aluno = PK_IdentAluno join {SQL.GetBdName(BdItem.Ident)}.dbo.D_NomeAnoEscolar d on FK_Ano = PK_NomeAnoEscolar left join {SQL.GetBdName(BdItem.Ident)}.dbo.D_EncarregadoEducacao ee on EncarregadoEducacao = PK_EncarregadoEducacao where AnoLectivo = {anoLetivo} and FK_SituacaoMatricula = 1 and M_Turma.FK_EscolaAgrupamento in ({String.Join(", ", idEscola)})  and numeroprocesso = {processo}"
            ' Vocational rows are appended after basic rows, so the row picked below comes from
            ' basic education whenever one exists there.
            res.Merge(SQL.Q(BdItem.Profissional, query))
        End If
        'Vamos agora validar quem existe naquela escola
        If res.Rows.Count = 0 Then
            Return Nothing
        End If

        ' Only the first matching row is used. Other enrolments with the same process number are
        ' ignored.
        Dim row = res.Rows(0)


        Dim aluno As New Irmao
        aluno.Processo = row.Try("numeroprocesso", 0)
        aluno.Nome = row.Try("Nome")
        aluno.IdMatricula = row.Try("PK_Matricula", 0)
        aluno.IdAluno = row.Try("PK_IdentAluno", 0)
        aluno.Turma = row.Try("Turma")
        aluno.Ano = row.Try("Ano")
        aluno.AnoAbreviado = row.Try("NomeAbreviadoParaTurma")
        aluno.Pai = row.Try("pai")
        aluno.Mae = row.Try("mae")
        aluno.EE = row.Try("NomeEE")
        aluno.IdAno = row.Try("FK_Ano", 0)
        Return aluno

    End Function
    ''' <summary>
    ''' Finds a student by identity id within a year, with no school filter. This allows the match
    ''' to come from any school.
    ''' </summary>
    Public Shared Function GetStudentByFKAluno(fkAluno As Integer, anoLetivo As Integer) As Irmao
        Dim res As DataTable

        Dim query = $"select numeroprocesso, pai, mae, i.Nome, ee.nome NomeEE, PK_Matricula, PK_IdentAluno, d.Designacao Ano, d.NomeAbreviadoParaTurma, M_Turma.Designacao Turma, d.Pk_NomeAnoEscolar from M_Matricula join M_Turma on fk_turma = PK_Turma join {SQL.GetBdName(BdItem.Ident)}.dbo.I_IdentAluno i on FK_Aluno = PK_IdentAluno join {SQL.GetBdName(BdItem.Ident)}.dbo.D_NomeAnoEscolar d on FK_Ano = PK_NomeAnoEscolar left join {SQL.GetBdName(BdItem.Ident)}.dbo.D_EncarregadoEducacao ee on FK_EncarregadoEducacao = PK_EncarregadoEducacao where AnoLectivo = {anoLetivo} and FK_SituacaoDaMatricula in (1, 8, 6)  and pk_identaluno = {fkAluno}"
        res = SQL.Q(BdItem.Basico, query)

        If SubSistema.TemProfissional(False) Then
            query = $"select numeroprocesso, pai, mae, i.Nome, ee.nome NomeEE, PK_Matricula, PK_IdentAluno, d.Designacao Ano, d.NomeAbreviadoParaTurma, M_Turma.Designacao Turma, d.Pk_NomeAnoEscolar   from m_turma  join M_OfertaCurricular on PK_Turma = FK_Turma  join M_OfertaTurno on PK_OfertaCurricular = FK_OfertaCurricular  join M_LinhaMatricula on PK_OfertaTurno = FK_OfertaTurno  join M_Matricula on FK_Matricula = PK_Matricula join {SQL.GetBdName(BdItem.Ident)}.dbo.I_IdentAluno i on FK_Aluno = PK_IdentAluno join {SQL.GetBdName(BdItem.Ident)}.dbo.D_NomeAnoEscolar d on FK_Ano = PK_NomeAnoEscolar left join {SQL.GetBdName(BdItem.Ident)}.dbo.D_EncarregadoEducacao ee on EncarregadoEducacao = PK_EncarregadoEducacao where AnoLectivo = {anoLetivo} and FK_SituacaoMatricula = 1  and pk_identaluno = {fkAluno}"
            res.Merge(SQL.Q(BdItem.Profissional, query))
        End If
        'Vamos agora validar quem existe naquela escola
        If res.Rows.Count = 0 Then
            Return Nothing
        End If

        Dim row = res.Rows(0)


        Dim aluno As New Irmao
        aluno.Processo = row.Try("numeroprocesso", 0)
        aluno.Nome = row.Try("Nome")
        aluno.IdMatricula = row.Try("PK_Matricula", 0)
        aluno.IdAluno = row.Try("PK_IdentAluno", 0)
        aluno.Turma = row.Try("Turma")
        aluno.Ano = row.Try("Ano")
        aluno.AnoAbreviado = row.Try("NomeAbreviadoParaTurma")
        aluno.Pai = row.Try("pai")
        aluno.Mae = row.Try("mae")
        aluno.EE = row.Try("NomeEE")
        ' This query does not select FK_Ano, so the year id is read from Pk_NomeAnoEscolar, which
        ' the join makes equal to it.
        aluno.IdAno = row.Try("Pk_NomeAnoEscolar", 0)
        Return aluno

    End Function


End Class
