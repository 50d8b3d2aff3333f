' Fetches applications, offers and import-log text from a central REST service through RestSharp,
' fills in school, course and year names, and reconciles each application with last year's local
' enrolment rows, sending corrections back to the central service. The fetch methods and
' UpdateAbono check SharedFunctions.CentralNaoConfigurada first and return an empty list, empty
' object or empty string when it holds. CodigoAnoCurricular is shared state: both URL properties
' read it, so it has to be set before they are used, as getOfertasComparador and getCandidaturas
' do. The influence-area methods send one request each through EnviaPedidoAreaInfluencia and
' mirror a successful result in the in-memory application lines.
Imports InovarMais.Core
Imports InovarMais.Core.Extensions.Data
Imports InovarSisoDal
Imports InovarSisoDal.CentralCandidaturas
Imports RestSharp
Imports InovarDal
Imports InovarDal.DALMISI
Imports ServiceStack.Text
Public Class CandidaturasController
    ''' <summary>
    ''' Curricular year used as the last path segment by URLCompleto and URLOfertasComparador; it
    ''' keeps the value from the previous call until one of the fetch methods overwrites it.
    ''' </summary>
    Property CodigoAnoCurricular As Integer
    Private ReadOnly Property URLCompleto() As String
        Get
            ' Path segments are agrupamento code, central school year and curricular year, in that
            ' order; the base URL and this part are joined with a single "/".
            Dim strPartialURL As String = String.Format("api/candidaturas/GetForAnoLetivo/{0}/{1}/{2}", SharedFunctions.GetCodAgrupamento, SharedFunctions.GetAnoLetivoCentral, CodigoAnoCurricular)
            Return SharedFunctions.GetUrlCentral & "/" & strPartialURL
        End Get
    End Property
    Private ReadOnly Property URLOfertasComparador() As String
        Get
            ' Same three segments as URLCompleto but on the comparator offers endpoint, so it also
            ' depends on CodigoAnoCurricular being set beforehand.
            Dim strPartialURL As String = String.Format("api/Comparador/DaOfertas/{0}/{1}/{2}", SharedFunctions.GetCodAgrupamento, SharedFunctions.GetAnoLetivoCentral, CodigoAnoCurricular)
            Return SharedFunctions.GetUrlCentral & "/" & strPartialURL
        End Get
    End Property
    Public Function getOfertasComparador(_codigoAnoCurricular As Integer) As List(Of OfertasCentral)
        ' Set before the configuration check so the property is up to date even when the method
        ' returns early.
        CodigoAnoCurricular = _codigoAnoCurricular
        If SharedFunctions.CentralNaoConfigurada Then Return New List(Of OfertasCentral)

        Dim objwsClient As RestClient = New RestClient(URLOfertasComparador)
        Dim objRQ As RestRequest = New RestRequest(Method.[GET])
        objRQ.AddCentralHeaders()
        ' A deserialisation or transport failure leaves Data as Nothing, which is turned into an
        ' empty list so callers can always enumerate the result.
        Dim data = objwsClient.Execute(Of List(Of OfertasCentral))(objRQ).Data
        If data Is Nothing Then Return New List(Of OfertasCentral)
        Return data
    End Function

    Property numerosDeIdentificacao As List(Of String)
    Public Function getCandidaturasComparador(_codigoAnoCurricular As Integer, _codigoEscola As Integer, _codigoCurso As Integer) As List(Of InovarSisoDal.CentralCandidaturas.CandidaturaLinha)
        If SharedFunctions.CentralNaoConfigurada Then Return New List(Of InovarSisoDal.CentralCandidaturas.CandidaturaLinha)
        ' Unlike the offers call, the URL is built locally from the arguments, with school and
        ' course added as fourth and fifth segments, and CodigoAnoCurricular is left untouched.
        Dim strCompleto = SharedFunctions.GetUrlCentral & "/" & String.Format("api/Comparador/DaCandidaturas/{0}/{1}/{2}/{3}/{4}", SharedFunctions.GetCodAgrupamento, SharedFunctions.GetAnoLetivoCentral, _codigoAnoCurricular, _codigoEscola, _codigoCurso)
        Dim _objwsClient As RestClient = New RestClient(strCompleto)
        Dim _objRQ As RestRequest = New RestRequest(Method.[GET])
        _objRQ.AddCentralHeaders()
        Dim data = _objwsClient.Execute(Of List(Of InovarSisoDal.CentralCandidaturas.CandidaturaLinha))(_objRQ).Data
        If data Is Nothing Then Return New List(Of InovarSisoDal.CentralCandidaturas.CandidaturaLinha)
        Return data
    End Function

    Function getLastImportDate(codigoAnoCurricular As Integer) As String
        ' A zero year returns an empty string before any request, so the caller can tell "no year
        ' chosen" apart from "no import yet".
        If codigoAnoCurricular = 0 Then Return ""
        If SharedFunctions.CentralNaoConfigurada Then Return ""
        Dim objwsClient As RestClient = New RestClient(SharedFunctions.GetUrlCentral)
        ' The endpoint takes the curricular year first and the central school year second, the
        ' reverse of the order used by the other paths in this class.
        Dim objRQ As RestRequest = New RestRequest("/api/candidaturas/GetLogImportacao/{0}/{1}".FormatWith(codigoAnoCurricular, SharedFunctions.GetAnoLetivoCentral()), Method.[GET])
        objRQ.AddCentralHeaders()
        Dim strResponse As String = objwsClient.Execute(objRQ).Content
        ' The response is a JSON string, so it arrives wrapped in double quotes; a body of just
        ' two quote characters is empty after stripping and is reported like a missing body.
        If String.IsNullOrEmpty(strResponse) Then Return "Importação não realizada"
        If String.IsNullOrEmpty(strResponse.Replace("""", "")) Then Return "Importação não realizada"

        ' For example, a body of "abc" with its quotes gives "Última importação a abc".
        Return "Última importação a " & strResponse.Replace("""", "")
    End Function

    Function getCandidaturas(_codigoAnoCurricular As Integer) As List(Of CandidaturaCab)
        ' Returns before CodigoAnoCurricular is assigned, so a zero year leaves the property at
        ' its earlier value.
        If _codigoAnoCurricular = 0 Then Return New List(Of CandidaturaCab)
        CodigoAnoCurricular = _codigoAnoCurricular
        If SharedFunctions.CentralNaoConfigurada Then Return New List(Of CandidaturaCab)
        Dim objwsClient As RestClient = New RestClient(URLCompleto)
        Dim objRQ As RestRequest = New RestRequest(Method.[GET])
        objRQ.AddCentralHeaders()

        Dim data = objwsClient.Execute(Of List(Of InovarSisoDal.CentralCandidaturas.CandidaturaCab))(objRQ).Data
        If data Is Nothing Then Return New List(Of CandidaturaCab)

        ' Names are filled before reconciliation, so every returned line carries school, year and
        ' course text even if it is skipped below.
        PreencherNomeEscola(data)




        PreencherNomeAnoCurricular(data)

        PreencherNomeCurso(data)
        ' Two filters are built: CC and BI numbers are compared on their first 8 characters, every
        ' other identifier on its full trimmed value. Each entry is already quoted with inner
        ' quotes doubled, ready for a SQL IN list.
        Dim numerosParaFiltrar As New List(Of String)
        Dim outrosNumerosParaFiltrar As New List(Of String)
        For Each x In data
            ' The identifier is expected as type and number separated by a space; for "CC
            ' 123456789" part 1 is "123456789" and the 8-character prefix "12345678" goes into the
            ' first list.
            Dim partesDoNumeroIdentificacao As String() = x.NumeroDeIdentificacao.Split(" ")
            ' Identifiers without a space give one part and are left out of both lists.
            If partesDoNumeroIdentificacao.Length < 2 Then Continue For
            If x.NumeroDeIdentificacao.StartsWith("CC") OrElse x.NumeroDeIdentificacao.StartsWith("BI") Then
                Dim numero As String = partesDoNumeroIdentificacao(1).Substring(0, Math.Min(partesDoNumeroIdentificacao(1).Length, 8))
                numerosParaFiltrar.Add("'" & numero.Replace("'", "''") & "'")
            Else
                outrosNumerosParaFiltrar.Add("'" & partesDoNumeroIdentificacao(1).Trim.Replace("'", "''") & "'")
            End If
        Next

        numerosParaFiltrar.RemoveAll(Function(x) String.IsNullOrEmpty(x))
        ' An empty IN () is not valid SQL, so an empty list gets one quoted placeholder value and
        ' the query still runs.
        If Not numerosParaFiltrar.Any Then numerosParaFiltrar.Add("'TESTE'")
        outrosNumerosParaFiltrar.RemoveAll(Function(x) String.IsNullOrEmpty(x))
        If Not outrosNumerosParaFiltrar.Any Then outrosNumerosParaFiltrar.Add("'TESTE'")
        ' Reads last year's enrolments (central school year minus 1) for students whose
        ' other-document identifier matches either list, exposing both the 8-character prefix and
        ' the full value so the loop below can search either. Only the listed matriculation
        ' situations are kept, and rows are ordered newest enrolment first so dr.First below is
        ' the most recent one.
        Dim dtTab = SQL.Q([Shared].BdItem.Ident, "select substring(isnull(" & DALIDENT.IdentAluno.Columns.OutroDocIdent & ", ''), 1, 8) OutroDocIdent, isnull(" & DALIDENT.IdentAluno.Columns.OutroDocIdent & ", '') OutroDocIdentX, " & DALIDENT.IdentAluno.Columns.NumeroProcesso & ", " & DALIDENT.EscolasAgrupamento.Columns.CodigoEscolaMISI & ", " & DALENSINOBASICO.Matricula.Columns.Cei & ", " & DALENSINOBASICO.Matricula.Columns.ReduzTurma & ", " & DALENSINOBASICO.Matricula.Columns.EscalaoAbonoFamilia & ", " & DALENSINOBASICO.Matricula.Columns.TransitaExtenso & ", " & DALENSINOBASICO.Matricula.Columns.Fk_Nivel & ", " & DALENSINOBASICO.AvaliacaoMatriculaTurma.Columns.Fk_AvaliacaoMatricula & " from " & DALENSINOBASICO.Tables.Turma & " join " & DALENSINOBASICO.Tables.Matricula & " on " & DALENSINOBASICO.Turma.Columns.Pk_Turma & " = " & DALENSINOBASICO.Matricula.Columns.Fk_Turma & " left join " & DALENSINOBASICO.Tables.AvaliacaoMatriculaTurma & " on " & DALENSINOBASICO.Turma.Columns.Pk_Turma & " = " & DALENSINOBASICO.AvaliacaoMatriculaTurma.Fk_TurmaColumn.QualifiedName & " and " & DALENSINOBASICO.AvaliacaoMatriculaTurma.Columns.Fk_Matricula & " = " & DALENSINOBASICO.Matricula.Columns.Pk_Matricula &
                                                        " join " & SQL.GetBdName([Shared].BdItem.Ident) & ".dbo." & DALIDENT.Tables.IdentAluno & " on " & DALENSINOBASICO.Matricula.Columns.Fk_Aluno & " = " & DALIDENT.IdentAluno.Columns.Pk_IdentAluno &
                                                        " join " & SQL.GetBdName([Shared].BdItem.Ident) & ".dbo." & DALIDENT.Tables.EscolasAgrupamento & " on " & DALENSINOBASICO.Tables.Turma & "." & DALENSINOBASICO.Turma.Columns.Fk_Escola & " = " & DALIDENT.EscolasAgrupamento.Columns.Pk_EscolaAgrupamento &
                                                        " where ((substring(isnull(" & DALIDENT.IdentAluno.Columns.OutroDocIdent &
                                                        ", ''), 1, 8) in (" & numerosParaFiltrar.ToCsv & ")) or (isnull(" & DALIDENT.IdentAluno.Columns.OutroDocIdent & ", '') in (" & outrosNumerosParaFiltrar.ToCsv & "))) and " & DALENSINOBASICO.Turma.Columns.AnoLectivo & " = " & (SharedFunctions.GetAnoLetivoCentral() - 1) & "  and " & DALENSINOBASICO.Matricula.Columns.Fk_SituacaoDaMatricula & " IN (1, 6, 8) order by " & DALENSINOBASICO.Matricula.Columns.DataMatricula & " desc")
        For Each _corrente In data
            ' Copied before Processo is overwritten, because the unchanged check further down
            ' compares the central value with the local one.
            Dim processo = _corrente.Processo
            ' Any identifier containing "ci" in any case is handed to OcultarProcessoAoNIF and
            ' gets no matching at all.
            If _corrente.NumeroDeIdentificacao.ToLower.Contains("ci") Then
                SharedFunctions.OcultarProcessoAoNIF(_corrente.NumeroDeIdentificacao)
                Continue For
            End If
            Dim dr As DataRow() = Nothing
            Dim sNif As String = ""
            Dim partesDoNumeroIdentificacao As String() = _corrente.NumeroDeIdentificacao.Split(" ")
            ' Only identifiers that split into exactly two parts are looked up; any other shape
            ' leaves dr as Nothing and takes the no-match branch below.
            If partesDoNumeroIdentificacao.Length = 2 Then
                If _corrente.NumeroDeIdentificacao.StartsWith("CC") OrElse _corrente.NumeroDeIdentificacao.StartsWith("BI") Then
                    Dim numero As String = partesDoNumeroIdentificacao(1).Substring(0, Math.Min(partesDoNumeroIdentificacao(1).Length, 8))
                    sNif = numero
                    ' CC and BI search the 8-character prefix column, matching how
                    ' numerosParaFiltrar was built.
                    dr = dtTab.Select(DALIDENT.IdentAluno.Columns.OutroDocIdent & " = '" & numero.Replace("'", "''") & "'")
                Else
                    sNif = partesDoNumeroIdentificacao(1)
                    ' Other identifiers search the full-value column, the one aliased with an "X"
                    ' suffix in the query.
                    dr = dtTab.Select(DALIDENT.IdentAluno.Columns.OutroDocIdent & "X = '" & partesDoNumeroIdentificacao(1).Replace("'", "''") & "'")
                End If
            End If
            ' No local enrolment found, so the identifier goes to the same helper used for the
            ' "ci" case.
            If dr Is Nothing OrElse dr.Length = 0 Then
                SharedFunctions.OcultarProcessoAoNIF(_corrente.NumeroDeIdentificacao)
            Else
                ' Auto-validation needs exactly one line, for year 1, at the same school the
                ' student attended last year, and not yet validated; MarcaCandidatura then
                ' validates it on the central service and the local lines are flagged to match.
                Dim validaAutomaticamente = _corrente.LinhasCandidatura.Count = 1 AndAlso _corrente.LinhasCandidatura.FirstOrDefault.AnoCurricular = 1 AndAlso _corrente.CodigoEscolaAnoAnterior = _corrente.LinhasCandidatura.FirstOrDefault.CodigoEscola AndAlso Not _corrente.LinhasCandidatura.FirstOrDefault.Validada
                If validaAutomaticamente Then
                    MarcaCandidatura(_corrente.Id, True)
                    ' Every local line is flagged even when MarcaCandidatura returns False, since
                    ' its result is not checked.
                    _corrente.LinhasCandidatura.ForEach(Sub(x) x.Validada = True)
                End If
                ' DataRows.Try falls back to 0 when the value is missing, so an empty process
                ' number becomes 0.
                Dim processoMISI As Integer = DataRows.Try(dr.First, DALIDENT.IdentAluno.Columns.NumeroProcesso, 0)

                _corrente.Processo = processoMISI
                ' An application already flagged as corrected keeps only the new process number,
                ' with no comparison and no correction sent.
                If _corrente.CorrigidaPeloInovarAlunos Then Continue For
                Dim codigoEscola As Integer = DataRows.Try(dr.First, DALIDENT.EscolasAgrupamento.Columns.CodigoEscolaMISI, 0)
                Dim nivel As Integer = DataRows.Try(dr.First, DALENSINOBASICO.Matricula.Columns.Fk_Nivel, 0)
                Dim CEI As Boolean = DataRows.Try(dr.First, DALENSINOBASICO.Matricula.Columns.Cei, False)
                ' ReduzTurma is read as a number and counts as true only when it equals 1.
                Dim reduz As Boolean = DataRows.Try(dr.First, DALENSINOBASICO.Matricula.Columns.ReduzTurma, 0) = 1
                Dim abonoFamilia As Integer = DataRows.Try(dr.First, DALENSINOBASICO.Matricula.Columns.EscalaoAbonoFamilia, 0)
                Dim avaliacao As Integer = DataRows.Try(dr.First, DALENSINOBASICO.AvaliacaoMatriculaTurma.Columns.Fk_AvaliacaoMatricula, 0)
                Dim isRepetente As Boolean = False

                ' Levels 9 and 11 judge repetition from the text outcome, so anything other than
                ' the three listed words, compared in upper case, counts as repeating. Level 14
                ' judges it from evaluation codes 1 and 3, and every other level is never marked
                ' as repeating.
                If {9, 11}.Contains(nivel) Then
                    isRepetente = Not {"TRANSITA", "APROVADO", "PROGRIDE"}.Contains(DataRows.Try(dr.First, DALENSINOBASICO.Matricula.Columns.TransitaExtenso).ToUpper)
                ElseIf nivel = 14 Then
                    isRepetente = Not {1, 3}.Contains(avaliacao)
                End If
                ' Skips the update when the central data already agree with the local row. The
                ' family-allowance tier counts as agreeing when the central tier is nonzero or the
                ' local one is zero, so a nonzero central tier is never replaced.
                If _corrente.CodigoEscolaAnoAnterior = codigoEscola AndAlso processo = processoMISI AndAlso _corrente.NeeCei = CEI AndAlso (_corrente.EscalaoAbonoFamilia <> 0 OrElse abonoFamilia = 0) AndAlso _corrente.NeeReduzTurma = reduz AndAlso isRepetente = _corrente.Repetente Then
                    'saltar iteração
                    Continue For
                End If
                _corrente.Processo = processoMISI
                _corrente.CodigoEscolaAnoAnterior = codigoEscola
                ' The agrupamento code comes from local configuration, because the matched
                ' enrolment belongs to this agrupamento.
                _corrente.CodigoAgrupamentoAnoAnterior = SharedFunctions.GetCodAgrupamento
                _corrente.Repetente = isRepetente
                _corrente.NeeCei = CEI
                _corrente.NeeReduzTurma = reduz
                ' A zero local tier never clears a central tier.
                If abonoFamilia <> 0 Then
                    _corrente.EscalaoAbonoFamilia = abonoFamilia
                End If
                ' Only applications whose values changed reach this call, once per application per
                ' fetch.
                EnviaCorrecaoParaACentral(_corrente)
            End If
        Next
        Return data
    End Function
    ''' <summary>
    ''' Builds the header sent to the central service with correction data. Agrupamento and school
    ''' are taken from the previous-year fields set by getCandidaturas, so this needs to run after
    ''' those assignments.
    ''' </summary>
    Private Sub EnviaCorrecaoParaACentral(candidatura As CandidaturaCab)
        Dim cabecalhocorrigido As New DadosDoCabecalho()
        cabecalhocorrigido.NumeroDeIdentificacao = candidatura.NumeroDeIdentificacao
        cabecalhocorrigido.AnoLetivo = candidatura.AnoLetivo
        cabecalhocorrigido.CodigoAgrupamento = candidatura.CodigoAgrupamentoAnoAnterior
        cabecalhocorrigido.CodigoEscola = candidatura.CodigoEscolaAnoAnterior
        cabecalhocorrigido.CodigoMunicipio = candidatura.CodigoMunicipio
        cabecalhocorrigido.NEECEI = candidatura.NeeCei
        cabecalhocorrigido.ReduzTurma = candidatura.NeeReduzTurma
        cabecalhocorrigido.PaisMenoresEEstudantes = candidatura.PaisEstudantesMenores
        cabecalhocorrigido.Repetente = candidatura.Repetente
        cabecalhocorrigido.Processo = candidatura.Processo
        cabecalhocorrigido.ExcluidaDaSeriacao = candidatura.ExcluidaDaSeriacao
        cabecalhocorrigido.JustificacaoDaExclusao = candidatura.JustificacaoDaExclusao
        cabecalhocorrigido.EscalaoAbonoFamilia = candidatura.EscalaoAbonoFamilia
        ' The header carries this installation's agrupamento, while the call below passes the
        ' application's own CodigoAgrupamentoMISIEnvio as a separate argument.
        cabecalhocorrigido.CodigoAgrupamentoMISIEnvio = SharedFunctions.GetCodAgrupamento
        cabecalhocorrigido.EEDelegadoNaoResidente = candidatura.EncarregadoDelegadoNaoResidente
        cabecalhocorrigido.CandidaturaTardia = candidatura.CandidaturaTardia
        CentralCandidaturasService.EnviaCandidaturas(candidatura.CodigoMunicipio, candidatura.AnoLetivo, candidatura.CodigoAgrupamentoMISIEnvio, cabecalhocorrigido, "/api/candidaturas/CorrigeDadosCandidaturaInovarAlunos", "")
    End Sub
    Function getCandidaturaByID(id As Integer) As CandidaturaCab
        If SharedFunctions.CentralNaoConfigurada Then Return New CandidaturaCab
        ' The id travels as a request header, not as a path segment.
        Dim objwsClient As RestClient = New RestClient(SharedFunctions.GetUrlCentral & "/api/candidaturas/GetByID")
        Dim objRQ As RestRequest = New RestRequest(Method.[GET])
        objRQ.AddCentralHeaders()

        objRQ.AddHeader("id", id)
        Dim data = objwsClient.Execute(Of InovarSisoDal.CentralCandidaturas.CandidaturaCab)(objRQ).Data
        ' A missing result gives an empty CandidaturaCab rather than Nothing, so callers cannot
        ' tell "not found" from "central not configured".
        If data Is Nothing Then Return New CandidaturaCab
        ' The single record is wrapped in a list so the list overloads fill its names; course
        ' names are not filled here.
        PreencherNomeEscola(New List(Of CandidaturaCab)({data}))
        PreencherNomeAnoCurricular(New List(Of CandidaturaCab)({data}))
        Return data
    End Function
    Function SetAreaDeInfluenciaResidenciaEERemoveInfluenciaDoAgrupamento(codigoEscolaParaArea As Integer, idAno As Integer, codigoAgrupamento As Integer, ByRef candidatura As CandidaturaCab) As Boolean
        ' Finds the other schools of the same agrupamento and year that are currently influence
        ' schools for the guardian's residence, removes each one on the central service, and only
        ' then sets the requested school. If any removal fails it returns False without setting
        ' the new area, but removals that already succeeded stay in place.
        Dim linhasARemover As List(Of Integer) = (From x In candidatura.LinhasCandidatura Where x.CodigoAgrupamento = codigoAgrupamento AndAlso x.CodigoEscola <> codigoEscolaParaArea AndAlso x.AnoCurricular = idAno AndAlso x.SitInfluenciaMoradaResidenciaEncEduc = SITUACAOINFLUENCIA.INFLUENTE Select x.CodigoEscola).ToList()
        Dim sucesso As Boolean = True
        For Each x In linhasARemover
            If Not RemoveAreaInfluenciaEReclamacaoResidenciaEE(x, idAno, candidatura) Then sucesso = False
        Next
        If Not sucesso Then Return False
        Return SetAreaInfluenciaResidenciaEE(codigoEscolaParaArea, idAno, candidatura)

    End Function
    Function SetAreaDeInfluenciaTrabalhoEERemoveInfluenciaDoAgrupamento(codigoEscolaParaArea As Integer, idAno As Integer, codigoAgrupamento As Integer, ByRef candidatura As CandidaturaCab) As Boolean
        ' Same sequence as the residence version, applied to the guardian's workplace influence
        ' state.
        Dim linhasARemover As List(Of Integer) = (From x In candidatura.LinhasCandidatura Where x.CodigoAgrupamento = codigoAgrupamento AndAlso x.CodigoEscola <> codigoEscolaParaArea AndAlso x.AnoCurricular = idAno AndAlso x.SitInfluenciaMoradaTrabalhoEncEduc = SITUACAOINFLUENCIA.INFLUENTE Select x.CodigoEscola).ToList()
        Dim sucesso As Boolean = True
        For Each x In linhasARemover
            If Not RemoveAreaInfluenciaEReclamacaoTrabalhoEE(x, idAno, candidatura) Then sucesso = False
        Next
        If Not sucesso Then Return False
        Return SetAreaInfluenciaTrabalhoEE(codigoEscolaParaArea, idAno, candidatura)
    End Function

    Function SetAreaDeInfluenciaResidenciaAlunoRemoveInfluenciaDoAgrupamento(codigoEscolaParaArea As Integer, idAno As Integer, codigoAgrupamento As Integer, ByRef candidatura As CandidaturaCab) As Boolean
        ' Same sequence as the guardian versions, applied to the student's own residence influence
        ' state.
        Dim linhasARemover As List(Of Integer) = (From x In candidatura.LinhasCandidatura Where x.CodigoAgrupamento = codigoAgrupamento AndAlso x.CodigoEscola <> codigoEscolaParaArea AndAlso x.AnoCurricular = idAno AndAlso x.SitInfluenciaMoradaAluno = SITUACAOINFLUENCIA.INFLUENTE Select x.CodigoEscola).ToList()
        Dim sucesso As Boolean = True
        For Each x In linhasARemover
            If Not RemoveAreaInfluenciaResidenciaEReclamacaoAluno(x, idAno, candidatura) Then sucesso = False
        Next
        If Not sucesso Then Return False

        ' Unlike the query above, this one has no year filter: lines of the same agrupamento at
        ' other schools still marked influent are reset to NAO in memory only, with no request to
        ' the central service.
        For Each componente In (From x In candidatura.LinhasCandidatura Where x.CodigoAgrupamento = codigoAgrupamento AndAlso x.CodigoEscola <> codigoEscolaParaArea AndAlso x.SitInfluenciaMoradaAluno = SITUACAOINFLUENCIA.INFLUENTE)
            componente.SitInfluenciaMoradaAluno = SITUACAOINFLUENCIA.NAO
        Next

        'Remoção para Influência de Residência no Agrupamento do aluno


        Return SetAreaInfluenciaResidenciaAluno(codigoEscolaParaArea, idAno, candidatura)
    End Function


    Function SetAreaInfluenciaResidenciaEE(codigoEscola As Integer, idAno As Integer, candidatura As CandidaturaCab) As Boolean
        ' Lines are set to INFLUENTE before the request and not reverted if it fails, so after a
        ' False result they still show INFLUENTE.
        For Each componente In candidatura.LinhasCandidatura.Where(Function(x) x.CodigoEscola = codigoEscola)
            componente.SitInfluenciaMoradaResidenciaEncEduc = SITUACAOINFLUENCIA.INFLUENTE
        Next
        ' The level derived from the year goes in the nivel header; the complaint and removal
        ' methods omit it, so they send 0.
        Dim nivel = ConverteAnosEmNivel(idAno)
        Dim strURL = "/api/areasinfluencia/SetAreaInfluenciaResidenciaEE"
        If EnviaPedidoAreaInfluencia(strURL, codigoEscola, candidatura.NumeroDeIdentificacao, candidatura.AnoLetivo, idAno, nivel) Then
            ' Runs again after success over the same lines, so the final state does not depend on
            ' the loop above.
            candidatura.LinhasCandidatura.ForEach(Sub(x)
                                                      If x.CodigoEscola = codigoEscola Then
                                                          ' Values written back by this group of methods: INFLUENTE
                                                          ' after setting an area, RECLAMADA after a complaint,
                                                          ' NAO after a removal.
                                                          x.SitInfluenciaMoradaResidenciaEncEduc = SITUACAOINFLUENCIA.INFLUENTE
                                                      End If
                                                  End Sub)
            Return True
        Else
            Return False
        End If
    End Function
    Function SetAreaInfluenciaTrabalhoEE(codigoEscola As Integer, idAno As Integer, ByRef candidatura As CandidaturaCab) As Boolean
        ' Marked before the request and left as is on failure, like the residence version.
        For Each componente In candidatura.LinhasCandidatura.Where(Function(x) x.CodigoEscola = codigoEscola)
            componente.SitInfluenciaMoradaTrabalhoEncEduc = SITUACAOINFLUENCIA.INFLUENTE
        Next
        Dim nivel = ConverteAnosEmNivel(idAno)
        Dim strURL = "/api/areasinfluencia/SetAreaInfluenciaTrabalhoEE"
        If EnviaPedidoAreaInfluencia(strURL, codigoEscola, candidatura.NumeroDeIdentificacao, candidatura.AnoLetivo, idAno, nivel) Then
            candidatura.LinhasCandidatura.ForEach(Sub(x)
                                                      If x.CodigoEscola = codigoEscola Then
                                                          x.SitInfluenciaMoradaTrabalhoEncEduc = SITUACAOINFLUENCIA.INFLUENTE
                                                      End If
                                                  End Sub)
            Return True
        Else
            Return False
        End If
    End Function
    Function SetAreaInfluenciaResidenciaAluno(codigoEscola As Integer, idAno As Integer, ByRef candidatura As CandidaturaCab) As Boolean
        ' Marked before the request and left as is on failure, like the guardian versions.
        For Each componente In candidatura.LinhasCandidatura.Where(Function(x) x.CodigoEscola = codigoEscola)
            componente.SitInfluenciaMoradaAluno = SITUACAOINFLUENCIA.INFLUENTE
        Next

        Dim nivel = ConverteAnosEmNivel(idAno)
        Dim strURL = "/api/areasinfluencia/SetAreaInfluenciaResidenciaAluno"
        If EnviaPedidoAreaInfluencia(strURL, codigoEscola, candidatura.NumeroDeIdentificacao, candidatura.AnoLetivo, idAno, nivel) Then
            candidatura.LinhasCandidatura.ForEach(Sub(x)
                                                      If x.CodigoEscola = codigoEscola Then
                                                          x.SitInfluenciaMoradaAluno = SITUACAOINFLUENCIA.INFLUENTE
                                                      End If
                                                  End Sub)
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Lines change to RECLAMADA only after the central service accepts the request; on failure
    ''' nothing local changes.
    ''' </summary>
    Function ReclamaAreaInfluenciaResidenciaEE(codigoEscola As Integer, idAno As Integer, ByRef candidatura As CandidaturaCab) As Boolean
        Dim strURL = "/api/areasinfluencia/SetReclamacaoResidenciaEE"
        If EnviaPedidoAreaInfluencia(strURL, codigoEscola, candidatura.NumeroDeIdentificacao, candidatura.AnoLetivo, idAno) Then
            candidatura.LinhasCandidatura.ForEach(Sub(x)
                                                      If x.CodigoEscola = codigoEscola Then
                                                          x.SitInfluenciaMoradaResidenciaEncEduc = SITUACAOINFLUENCIA.RECLAMADA
                                                      End If
                                                  End Sub)
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Same pattern as the residence complaint, on the guardian's workplace state.
    ''' </summary>
    Function ReclamaAreaInfluenciaTrabalhoEE(codigoEscola As Integer, idAno As Integer, ByRef candidatura As CandidaturaCab) As Boolean

        Dim strURL = "/api/areasinfluencia/SetReclamacaoTrabalhoEE"
        If EnviaPedidoAreaInfluencia(strURL, codigoEscola, candidatura.NumeroDeIdentificacao, candidatura.AnoLetivo, idAno) Then
            candidatura.LinhasCandidatura.ForEach(Sub(x)
                                                      If x.CodigoEscola = codigoEscola Then
                                                          x.SitInfluenciaMoradaTrabalhoEncEduc = SITUACAOINFLUENCIA.RECLAMADA
                                                      End If
                                                  End Sub)
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Same pattern as the guardian complaints, on the student's residence state.
    ''' </summary>
    Function ReclamaAreaInfluenciaResidenciaAluno(codigoEscola As Integer, idAno As Integer, ByRef candidatura As CandidaturaCab) As Boolean

        Dim strURL = "/api/areasinfluencia/SetReclamacaoResidenciaAluno"
        If EnviaPedidoAreaInfluencia(strURL, codigoEscola, candidatura.NumeroDeIdentificacao, candidatura.AnoLetivo, idAno) Then
            candidatura.LinhasCandidatura.ForEach(Sub(x)
                                                      If x.CodigoEscola = codigoEscola Then
                                                          x.SitInfluenciaMoradaAluno = SITUACAOINFLUENCIA.RECLAMADA
                                                      End If
                                                  End Sub)
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Called by SetAreaDeInfluenciaResidenciaAlunoRemoveInfluenciaDoAgrupamento for each school to
    ''' clear; local lines become NAO only on success.
    ''' </summary>
    Function RemoveAreaInfluenciaResidenciaEReclamacaoAluno(codigoEscola As Integer, idAno As Integer, ByRef candidatura As CandidaturaCab) As Boolean

        Dim strURL = "/api/reclamacao/RemoveAreaInfluenciaEReclamacaoResidenciaAluno"
        If EnviaPedidoAreaInfluencia(strURL, codigoEscola, candidatura.NumeroDeIdentificacao, candidatura.AnoLetivo, idAno) Then
            candidatura.LinhasCandidatura.ForEach(Sub(x)
                                                      If x.CodigoEscola = codigoEscola Then
                                                          x.SitInfluenciaMoradaAluno = SITUACAOINFLUENCIA.NAO
                                                      End If
                                                  End Sub)
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Called for each school to clear before a new guardian residence area is set; local lines
    ''' become NAO only on success.
    ''' </summary>
    Function RemoveAreaInfluenciaEReclamacaoResidenciaEE(codigoEscola As Integer, idAno As Integer, ByRef candidatura As CandidaturaCab) As Boolean
        Dim strURL = "/api/reclamacao/RemoveAreaInfluenciaEReclamacaoResidenciaEE"
        If EnviaPedidoAreaInfluencia(strURL, codigoEscola, candidatura.NumeroDeIdentificacao, candidatura.AnoLetivo, idAno) Then
            candidatura.LinhasCandidatura.ForEach(Sub(x)
                                                      If x.CodigoEscola = codigoEscola Then
                                                          x.SitInfluenciaMoradaResidenciaEncEduc = SITUACAOINFLUENCIA.NAO
                                                      End If
                                                  End Sub)
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Called for each school to clear before a new guardian workplace area is set; local lines
    ''' become NAO only on success.
    ''' </summary>
    Function RemoveAreaInfluenciaEReclamacaoTrabalhoEE(codigoEscola As Integer, idAno As Integer, ByRef candidatura As CandidaturaCab) As Boolean
        Dim strURL = "/api/reclamacao/RemoveAreaInfluenciaEReclamacaoTrabalhoEE"
        If EnviaPedidoAreaInfluencia(strURL, codigoEscola, candidatura.NumeroDeIdentificacao, candidatura.AnoLetivo, idAno) Then
            candidatura.LinhasCandidatura.ForEach(Sub(x)
                                                      If x.CodigoEscola = codigoEscola Then
                                                          x.SitInfluenciaMoradaTrabalhoEncEduc = SITUACAOINFLUENCIA.NAO
                                                      End If
                                                  End Sub)
            Return True
        Else
            Return False
        End If
    End Function
    Function MarcaCandidatura(id As Integer, estado As Boolean) As Boolean
        ' Ids below 1 are rejected without a request, which also covers the empty CandidaturaCab
        ' returned on failure if its Id is 0.
        If id < 1 Then Return False
        ' Sent as POST with id and state in headers; the result is whatever ComunicaComCentral
        ' reports.
        Dim objRQ As RestRequest = New RestRequest(Method.POST)
        objRQ.AddCentralHeaders

        objRQ.AddHeader("id", id.ToString)
        objRQ.AddHeader("estado", estado.ToString)
        Return SharedFunctions.ComunicaComCentral(objRQ, "/api/candidaturas/ValidaCandidatura")
    End Function
    Function MarcaColocacao(id As Integer, colocado As Boolean) As Boolean
        If id < 1 Then Return False
        ' Same header scheme as MarcaCandidatura, but sent as GET.
        Dim objRQ As RestRequest = New RestRequest(Method.[GET])
        objRQ.AddCentralHeaders

        objRQ.AddHeader("id", id.ToString)
        objRQ.AddHeader("colocado", colocado.ToString)
        Return SharedFunctions.ComunicaComCentral(objRQ, "/api/candidaturas/MarcaColucacaoNaLinha")
    End Function
    Private Function GetNomeCurso(codigoCurso As Integer)
        ' Looks the code up in the central course list (Item1 code, Item2 name) and returns the
        ' first name, or "" when the code is unknown.
        Dim matches = From curso In CentralCandidaturas.Listas.Cursos() Where curso.Item1 = codigoCurso
        If matches IsNot Nothing AndAlso matches.Count > 0 Then Return matches.First.Item2
        Return ""
    End Function
    Private Function GetNomeAnoCurricular(codigoAno As Integer)
        ' Same lookup against the curricular year list; an unknown year code gives "".
        Dim matches = From ano In CentralCandidaturas.Listas.AnosCurricularesV2 Where ano.Item1 = codigoAno
        If matches IsNot Nothing AndAlso matches.Count > 0 Then Return matches.First.Item2
        Return ""
    End Function
    Private Sub PreencherNomeEscola(ByRef candidaturas As List(Of CandidaturaCab))
        ' Collects each distinct school code across all lines so the school list is fetched with a
        ' single DaEscolas call.
        Dim escolas = (From candidatura In candidaturas From linha In candidatura.LinhasCandidatura Select linha.CodigoEscola).Distinct.ToList
        Dim listaEscolas As List(Of Escolas_Misi) = CentralCandidaturasService.DaEscolas(escolas)
        For Each candidatura In candidaturas
            For Each linha In candidatura.LinhasCandidatura

                Dim matches = From escola In listaEscolas Where escola.Cod_Escola = linha.CodigoEscola
                ' Codes missing from the reply get a generated name, e.g. code 123 becomes "Escola
                ' 123".
                Dim escolaDesconhecida As New Escolas_Misi With {.Cod_Escola = linha.CodigoEscola, .Nome = "Escola " & linha.CodigoEscola}
                linha.NomeEscola = matches.DefaultIfEmpty(escolaDesconhecida).FirstOrDefault.Nome
            Next
        Next
    End Sub
    Private Sub PreencherNomeEscola(ByRef candidatura As CandidaturaCab)
        ' Codes are not made distinct here, and unknown schools fall back to a blank Escolas_Misi,
        ' so they get that object's default name rather than the "Escola n" text.
        Dim escolas = (From linha In candidatura.LinhasCandidatura Select linha.CodigoEscola).ToList
        Dim listaEscolas As List(Of Escolas_Misi) = CentralCandidaturasService.DaEscolas(escolas)
        For Each linha In candidatura.LinhasCandidatura
            Dim matches = From escola In listaEscolas Where escola.Cod_Escola = linha.CodigoEscola

            linha.NomeEscola = matches.DefaultIfEmpty(New Escolas_Misi).FirstOrDefault.Nome
        Next
    End Sub

    Private Sub PreencherNomeCurso(ByRef candidaturas As List(Of CandidaturaCab))
        For Each candidatura In candidaturas
            For Each linha In candidatura.LinhasCandidatura
                ' One list lookup per line; an unknown course leaves an empty name.
                linha.NomeCurso = GetNomeCurso(linha.CodigoCurso)
            Next
        Next
    End Sub
    Private Sub PreencherNomeAnoCurricular(ByRef candidaturas As List(Of CandidaturaCab))
        For Each candidatura In candidaturas
            For Each linha In candidatura.LinhasCandidatura
                linha.AnoDescricao = GetNomeAnoCurricular(linha.AnoCurricular)
            Next
        Next
    End Sub
    Private Function EnviaPedidoAreaInfluencia(URl As String, codigoEscola As Integer, NumeroDeIdentificacao As String, AnoLetivo As Integer, anoCurricular As Integer, Optional nivel As Integer = 0) As Boolean
        ' Every influence request is a GET with all parameters in headers, including the session
        ' user name; the boolean result comes from ComunicaComCentral.
        Dim objRQ As RestRequest = New RestRequest(Method.[GET])
        objRQ.AddCentralHeaders
        objRQ.AddHeader("CodigoEscola", codigoEscola.ToString)
        objRQ.AddHeader("NumeroDeIdentificacao", NumeroDeIdentificacao.ToString)
        objRQ.AddHeader("AnoLetivo", AnoLetivo.ToString)
        objRQ.AddHeader("AnoCurricular", anoCurricular.ToString)
        objRQ.AddHeader("nivel", nivel.ToString)
        objRQ.AddHeader("loginInovar", SessionHelper.Username)
        Return SharedFunctions.ComunicaComCentral(objRQ, URl)
    End Function
    Private Function ConverteAnosEmNivel(ano As Integer) As Integer
        ' Maps a curricular year to a level band. Provided IsBetween includes both ends, the bands
        ' are consecutive, so year 7 gives 2, year 10 gives 3 and year 17 or 0 gives 0.
        If ano.IsBetween(1, 4) Then Return 1
        If ano.IsBetween(5, 8) Then Return 2
        If ano.IsBetween(9, 10) Then Return 3
        If ano.IsBetween(11, 13) Then Return 4
        If ano.IsBetween(14, 16) Then Return 5
        Return 0
    End Function
    Private Sub AtribuirNumeroProcesso(ByRef candidaturasDaCentral As List(Of CandidaturaCab))
        Dim nifs As List(Of String) = (From x In candidaturasDaCentral Where x.ImportadaDoPortal AndAlso x.CodigoAgrupamentoMISIEnvio <> SharedFunctions.GetCodAgrupamento Select x.NumeroDeIdentificacao).ToList()

    End Sub
    ''' <summary>
    ''' The first entry is a "&lt;Justificação&gt;" prompt, followed by three reasons chosen by the
    ''' flag and then two reasons shared by both cases, so each list has six entries. The
    ''' duplicate-application reason appears in both branches.
    ''' </summary>
    Public Shared Function GetListaDeJustificacoesExclusao(continuacao As Boolean) As List(Of String)
        Dim lista As New List(Of String)
        lista.Add("<Justificação>")
        If continuacao Then
            lista.Add("Candidatura duplicada (várias para o mesmo candidato/aluno)")
            lista.Add("Impossibilidade de confirmar o pedido de matrícula/renovação")
            lista.Add("Aluno aceite em escola fora do município")
        Else
            lista.Add("Candidatura a ano de escolaridade inválido (por reprovação ou outro motivo)")
            lista.Add("Candidatura criada por engano")
            lista.Add("Candidatura duplicada (várias para o mesmo candidato/aluno)")

        End If

        lista.Add("Aluno aceite em escola do ensino particular ou cooperativo do município")
        lista.Add("Aluno excluído do acesso ao ensino regular por maioridade")
        Return lista
    End Function
    Public Shared Function GetTextoAdiamento() As String
        Return "Adiamento de ingresso aceite."
    End Function
    ''' <summary>
    ''' Plain string equality, so the text must match GetTextoAdiamento exactly, including case and
    ''' the final full stop.
    ''' </summary>
    Public Shared Function VerificaSeAdiamento(justificacao As String) As Boolean
        Return justificacao = GetTextoAdiamento()
    End Function
    Shared Sub UpdateAbono(idPortal As String, abono As Integer)
        ' Shared and independent of CodigoAnoCurricular; nothing is sent when the central service
        ' is not configured.
        If SharedFunctions.CentralNaoConfigurada Then Return
        Dim strCompleto = SharedFunctions.GetUrlCentral & "/" & String.Format("api/candidaturas/UpdateEscalao/{0}/{1}", idPortal, abono)
        Dim objwsClient As RestClient = New RestClient(strCompleto)
        Dim objRQ As RestRequest = New RestRequest(Method.[GET])
        objRQ.AddCentralHeaders
        ' The response is not read, so a failed update goes unreported to the caller.
        objwsClient.Execute(objRQ)
    End Sub
End Class
