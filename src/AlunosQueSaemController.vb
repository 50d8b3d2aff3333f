' Finds the students of a given curricular year who appear in the central applications service, so
' they can be listed as leaving. It reads the enrolment rows for the year, loads each student's
' identity data and posts their identification numbers to the central service. It matches the
' returned applications back to students by tax number or by process number. Each matching
' enrolment row becomes an AlunoQueSai with its school name, its class label and, when the tax
' number matches, the central application header.
Imports InovarDal
Imports InovarDal.DALENSINOBASICO
Imports InovarDal.DALIDENT
Imports InovarMais.Core.Extensions.Collections
Imports InovarMais.Core.Extensions.Data
Imports InovarSisoDal.CentralCandidaturas
Imports InovarServices
Imports RestSharp
Imports ServiceStack.Text
Imports SubSonic

Public Class AlunosQueSaemController

    ''' <summary>
    ''' Row shape for the identity query; the column aliases OutroDocIdent and OutroDocIdentX fill
    ''' the two document properties by name.
    ''' </summary>
    Public Class Identificacao
        Property Pk_IdentAluno As Int32
        Property NumeroProcesso As Int32
        Property NFiscal As Int32
        Property Nome As String
        Property Id_TipoDocIdent As Integer
        Property OutroDocIdent As String
        Property OutroDocIdentX As String
    End Class

    Public Class AlunoQueSai
        Property processo As Int32
        Property nome As String
        Property escola As String
        Property turma As String
        Property nif As String
        Property cabecalhoCentral As CandidaturaCab
    End Class

    ''' <summary>
    ''' Request body for the central call; lNifs holds one prefixed identification string per
    ''' identity row.
    ''' </summary>
    Public Class ObjPost
        Public Property anoLetivo() As Integer
        Public Property codigoAgrupamento() As Integer
        Public Property anoCurricular() As Integer
        Public Property lNifs() As List(Of String)
    End Class

    Public Function GetAlunosQueSaem(idAno As Integer) As List(Of AlunoQueSai)
        Dim lAlunosQueSaem As New List(Of AlunoQueSai)
        Dim dtAlunos As DataTable
        Dim matriculasDosAlunos As DataRow() = Nothing
        Dim escolas As List(Of Integer)

        ' Each row carries the enrolment's student, class year, class designation and school,
        ' which are read again when the results are built.
        dtAlunos = DTAlunosDoNivel(idAno)
        Dim alunos = dtAlunos.Distinct(Matricula.Columns.Fk_Aluno)

        If Not alunos.Any Then
            Return lAlunosQueSaem
        End If

        ' OutroDocIdent is cut to its first 8 characters while OutroDocIdentX keeps the whole
        ' value; a null becomes an empty string in both.
        Dim infoAll As SqlQuery = DALIDENT.DB.Select(IdentAluno.Columns.Pk_IdentAluno, IdentAluno.Columns.Id_TipoDocIdent, "substring(isnull(" & IdentAluno.Columns.OutroDocIdent & ", ''), 1, 8) OutroDocIdent", "isnull(" & IdentAluno.Columns.OutroDocIdent & ", '') OutroDocIdentX", IdentAluno.Columns.NumeroProcesso, IdentAluno.Columns.NFiscal, IdentAluno.Columns.Nome).From(IdentAluno.Schema).Where(IdentAluno.Columns.Pk_IdentAluno).In(alunos)
        Dim info As List(Of Identificacao) = infoAll.ExecuteTypedList(Of Identificacao)()

        Dim clientCh As New RestClient(GetUrlCentral())
        Dim request As New RestRequest("api/candidaturas/GetAlunosParaFora/", [Method].POST)
        Dim prefixoPorTipoDoc As New Dictionary(Of Int32, String)

        'Cartão de cidadao
        prefixoPorTipoDoc(1) = "BI "

        'Passaporte
        prefixoPorTipoDoc(3) = "PA "

        'Autorização Residencia
        prefixoPorTipoDoc(4) = "AR "

        'Cartão de Cidadão com Nif
        prefixoPorTipoDoc(5) = "CC "


        Dim objCh As New ObjPost With {.anoLetivo = GetAnoLetivoCentral(), .codigoAgrupamento = GetCodAgrupamento(), .anoCurricular = idAno, .lNifs = New List(Of String)}
        For Each item In info
            ' Types 1 and 5 send their prefix plus the 8-character value, so type 1 with
            ' "123456789ZZ4" gives "BI 12345678". Other types send the full value, with no prefix
            ' when the type has no entry, so type 3 with "X1234567" gives "PA X1234567".
            If item.Id_TipoDocIdent.IsIn({1, 5}) Then
                objCh.lNifs.Add(prefixoPorTipoDoc(item.Id_TipoDocIdent) & item.OutroDocIdent)
            Else
                objCh.lNifs.Add(prefixoPorTipoDoc.Try(item.Id_TipoDocIdent, "") & item.OutroDocIdentX)
            End If
        Next

        request.AddJsonBody(objCh)
        request.AddHeader("apikey", GetApiKeyCentral().ToString())
        request.AddHeader("codigoagrupamento", GetCodAgrupamento().ToString())
        request.AddHeader("codigomunicipio", GetCodMunicipio().ToString())
        Dim cand = clientCh.Execute(Of List(Of CandidaturaCab))(request).Data


        ' When the response can't be read into a list, Data is Nothing; an empty list lets the
        ' matching below run and end in an empty result.
        If cand Is Nothing Then
            cand = New List(Of CandidaturaCab)
        End If

        ' A student matches when their tax number equals an application's identification number. A
        ' student also matches when an application whose identification starts with "CI" carries a
        ' positive process number equal to theirs.
        Dim lcandCc = cand.Select(Function(x) x.NumeroDeIdentificacao).Distinct.ToList
        Dim lProcessos As List(Of Integer) = cand.Where(Function(x) x.NumeroDeIdentificacao.ToUpper.StartsWith("CI") And x.Processo > 0).Select(Function(x) x.Processo).Distinct.ToList
        Dim lIdsAlunos As List(Of Integer) = info.Where(Function(x) lcandCc.Contains(CStr(x.NFiscal))).Select(Function(x) x.Pk_IdentAluno).ToList
        lIdsAlunos.AddRange(info.Where(Function(x) lProcessos.Contains(x.NumeroProcesso)).Select(Function(x) x.Pk_IdentAluno).ToList)

        If Not lIdsAlunos.Any Then
            Return lAlunosQueSaem
        End If

        ' Filters the original enrolment rows, so a student yields one entry per matching row
        ' rather than one per student.
        matriculasDosAlunos = dtAlunos.Select(Matricula.Columns.Fk_Aluno & " IN (" & lIdsAlunos.ToCsv() & ")")
        escolas = matriculasDosAlunos.Distinct(Turma.Columns.Fk_Escola)
        Dim dicEscola As Dictionary(Of Int32, String) = (New EscolasAgrupamentoCollection()).Where(EscolasAgrupamento.Columns.Pk_EscolaAgrupamento, SubSonic.Comparison.In, escolas).Load.ToDictionary(Function(x) x.Pk_EscolaAgrupamento, Function(f) f.NomeEscola)

        For Each rowAluno In matriculasDosAlunos
            Dim idAluno As Int32 = rowAluno.Try(Matricula.Columns.Fk_Aluno, 0)
            Dim idAnoPro As Int32 = rowAluno.Try(Turma.Columns.Fk_Ano, 0)
            Dim designacao As String = rowAluno.Try(Turma.Columns.Designacao)
            Dim idEscola As Int32 = rowAluno.Try(Turma.Columns.Fk_Escola, 0)

            Dim vIdentificador As Identificacao = info.Find(Function(x) x.Pk_IdentAluno = idAluno)

            ' The header is found only through a numeric identification equal to the tax number,
            ' so students matched only by process number get Nothing. A school missing from the
            ' dictionary gives an empty name.
            lAlunosQueSaem.Add(New AlunoQueSai With {.processo = vIdentificador.NumeroProcesso, .nif = CStr(vIdentificador.NFiscal), .nome = vIdentificador.Nome, .cabecalhoCentral = cand.FirstOrDefault(Function(x) IsNumeric(x.NumeroDeIdentificacao) AndAlso CDbl(x.NumeroDeIdentificacao) = vIdentificador.NFiscal), .turma = NomeAnoEscolarService.GetNomeAnoAbreviadoTurma(idAnoPro) & " " & designacao, .escola = dicEscola.Try(idEscola, "")})
        Next

        Return lAlunosQueSaem
    End Function

End Class
