' Selects, from one year's applications, those whose applicant matches a student already enrolled
' at the level for that year. GetAlunos loads the applications and the enrolled students' identity
' rows, then builds three lookup lists: document and tax numbers, process numbers, and a
' normalised name plus birth date key. It keeps any application that matches one of them. GetId
' normalises an application's identification string so that it can be compared with the document
' list.
Imports InovarDal
Imports InovarMais.Core.Extensions
Imports InovarMais.Core.Extensions.Data

Public Class AlunosQueContinuamController

    Public Function GetAlunos(ByVal idAno As Integer) As List(Of InovarSisoDal.CentralCandidaturas.CandidaturaCab)
        Dim candidaturas = (New CandidaturasController).getCandidaturas(idAno)

        Dim dt = SharedFunctions.DTAlunosDoNivel(idAno)

        ' Each student key appears once even if that student has several enrolment rows, and these
        ' keys limit the identity query below.
        Dim fks = DataTables.Distinct(dt, DALENSINOBASICO.Matricula.Columns.Fk_Aluno)

        Dim Query = DALIDENT.DB.Select(DALIDENT.IdentAluno.Columns.Id_TipoDocIdent,
                          DALIDENT.IdentAluno.Columns.OutroDocIdent,
                          DALIDENT.IdentAluno.Columns.NFiscal,
                          DALIDENT.IdentAluno.Columns.NumeroProcesso,
                          DALIDENT.IdentAluno.Columns.Nome,
                          DALIDENT.IdentAluno.Columns.Nascimento).
                From(DALIDENT.IdentAluno.Schema).
                Where(DALIDENT.IdentAluno.Columns.Pk_IdentAluno).In(fks)
        Dim dtx = Query.ExecuteDataSet.Tables(0)

        Dim BIs As New List(Of String)
        Dim nomeMais_Nasc As New List(Of String)

        For Each i As DataRow In dtx.Rows

            ' The document type defaults to 0 when absent, so such rows fall to Case Else and
            ' their document is kept whole.
            Dim idtipo = DataRows.Try(i, DALIDENT.IdentAluno.Columns.Id_TipoDocIdent, 0)
            Dim idOutro = DataRows.Try(i, DALIDENT.IdentAluno.Columns.OutroDocIdent)
            Dim nid = DataRows.Try(i, DALIDENT.IdentAluno.Columns.NFiscal)

            Select Case idtipo
                Case 1, 5
                    ' Types 1 and 5 are cut to at most 8 characters, matching how GetId trims CC
                    ' and BI numbers; taking the smaller length stops Substring throwing on
                    ' shorter values, so '1234567' stays '1234567'.
                    BIs.Add(idOutro.Substring(0, {idOutro.Length, 8}.Min))
                Case Else
                    BIs.Add(idOutro)
            End Select

            ' Tax numbers share the same list, so an application identifier equal to either a
            ' document or a tax number counts as a match.
            BIs.Add(nid)

        Next

        Dim procs = DataTables.Distinct(dtx, DALIDENT.IdentAluno.Columns.NumeroProcesso)

        For Each i As DataRow In dtx.Rows
            Dim nome As String = DataRows.Try(i, DALIDENT.IdentAluno.Columns.Nome)
            Dim nasc As DateTime = DataRows.Try(i, DALIDENT.IdentAluno.Columns.Nascimento, New Date(1900, 1, 1))
            ' The key is the trimmed uppercase name, '#', then the date in ToSqlDate form, so '
            ' Ana Silva ' gives 'ANA SILVA#' plus the date; a missing birth date falls back to 1
            ' January 1900.
            nomeMais_Nasc.Add(nome.Trim.ToUpper.StripAccents & "#" & nasc.ToSqlDate)
        Next

        ' An application is kept on any of three matches: its normalised identifier is in BIs; its
        ' positive process number is among the students' and its identifier starts with 'CI'; or
        ' its own name-and-birth-date key is in nomeMais_Nasc.
        Return candidaturas.
        Where(Function(x) If(BIs.Contains(GetId(x.NumeroDeIdentificacao)) OrElse
                               (procs.Contains(x.Processo) AndAlso x.Processo > 0 AndAlso
                                x.NumeroDeIdentificacao.ToUpper.StartsWith("CI")),
                                True,
                                If(nomeMais_Nasc.Contains(x.NomeAluno.Trim.ToUpper.StripAccents() & "#" & x.DataNascimento.ToSqlDate), True, False))).ToList
    End Function

    ''' <summary>
    ''' Splits on spaces. With exactly two tokens the second is the number, trimmed to 8 characters
    ''' when prefixed CC or BI, so 'BI 123456789' yields '12345678'. Any other token count returns
    ''' the first token, so a bare '123456789' comes back unchanged.
    ''' </summary>
    Private Function GetId(ByVal nid As String) As String

        Dim tk = nid.Split({" "c})
        Select Case tk.Length
            Case 2
                If nid.StartsWith("CC") Or nid.StartsWith("BI") Then
                    Return tk(1).Substring(0, {8, tk(1).Length}.Min)
                Else
                    Return tk(1)
                End If
            Case Else
                Return tk(0)
        End Select

    End Function

End Class
