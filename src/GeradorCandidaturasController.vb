' Drives one import of applications for a fixed school year, municipality, grouping and curricular
' year. ProcessarEEnviarCandidaturasXLSX loads a spreadsheet into CandidaturasParaImportar, sends
' it through CentralCandidaturasService, posts a log entry about the applications' origin, sends
' any queued header updates and summarises the per-key results. The comparison helpers match
' applications against the CandidaturasNoSistema snapshot. They drop those whose lines are
' unchanged, and for continuation applications they queue header data in
' DadosCandidaturasAAtualizar instead.
Imports Telerik.Reporting
Imports InovarSisoDal.CentralCandidaturas
Imports TaskBar

Public Class GeradorCandidaturasController

    Dim AnoCurricular As Integer
    ''' <summary>
    ''' Working list to send: the XLSX path replaces it wholesale, while the comparison helpers
    ''' remove unchanged entries or append continuation ones.
    ''' </summary>
    Dim CandidaturasParaImportar As List(Of CandidaturaCab)
    ''' <summary>
    ''' Header updates queued by GeraCabecalho; EnviaDadosCabecalho posts them one per call.
    ''' </summary>
    Dim DadosCandidaturasAAtualizar As List(Of DadosDoCabecalho)
    Dim AnoLetivo As Integer
    Dim CodigoMunicipio As Integer
    Dim CodigoAgrupamento As Integer
    Dim resultadoExportacao As New Dictionary(Of String, String)
    ''' <summary>
    ''' Snapshot supplied by the caller; the helpers only filter and read it, never modify it.
    ''' </summary>
    Dim CandidaturasNoSistema As List(Of CandidaturaCab)
    Dim UserName As String
    Public Sub New(_anoLetivo As Integer, codMunicipio As Integer, _codigoAgrupamento As Integer, _anoCurricular As Integer, _username As String, _candidaturasNoSistema As List(Of CandidaturaCab))
        AnoLetivo = _anoLetivo
        CodigoMunicipio = codMunicipio
        CodigoAgrupamento = _codigoAgrupamento
        CandidaturasParaImportar = New List(Of CandidaturaCab)
        DadosCandidaturasAAtualizar = New List(Of DadosDoCabecalho)
        CandidaturasNoSistema = _candidaturasNoSistema
        AnoCurricular = _anoCurricular
        UserName = _username
    End Sub

    ''' <summary>
    ''' Progress spans a two-step range with only step 1 reported here, and the same PBar goes to
    ''' the service. A Nothing PBar simply skips reporting.
    ''' </summary>
    Public Function ProcessarEEnviarCandidaturasXLSX(PBar As ProgrBar, caminho As String) As String

        If PBar IsNot Nothing Then
            PBar.SetMinMaxProgressBar(1, 2)
        End If

        If (PBar IsNot Nothing) Then
            PBar.ReportProgress(1, "", "A ler informação dos ficheiros...")
        End If
        ' Replaces rather than extends the working list, reading only the current curricular year.
        CandidaturasParaImportar = New ImportadorXLSX() _
            .LoadCandidaturas(caminho, AnoCurricular)

        ' This local dictionary, not the field of the same name, is what gets summarised.
        Dim resultadoExportacao = CentralCandidaturasService.EnviaCandidaturasV2(CodigoMunicipio, CodigoAgrupamento, CandidaturasParaImportar, AnoLetivo, UserName, PBar)

        ' Logged from the loaded list regardless of how many sends succeeded.
        EnviaLogNovasCandidaturas()
        If Me.DadosCandidaturasAAtualizar.Count > 0 Then
            EnviaDadosCabecalho()
        End If
        Return TrataResultadoExportacao(resultadoExportacao)
    End Function

    ''' <summary>
    ''' Posts each queued header separately, with an empty final argument where EnviaLog passes the
    ''' user name.
    ''' </summary>
    Private Sub EnviaDadosCabecalho()
        For Each c In Me.DadosCandidaturasAAtualizar
            CentralCandidaturasService.EnviaCandidaturas(CodigoMunicipio, AnoLetivo, CodigoAgrupamento, c, "/api/candidaturas/AtualizaDadosCandidatura", "")
        Next
    End Sub
    ''' <summary>
    ''' An entry counts as sent when its trimmed, lower-cased value contains "sucesso" or
    ''' "gravadas"; any other entry is listed as "key - value". Example: {A: "Gravada com Sucesso",
    ''' B: "Erro"} gives "Candidaturas enviadas com sucesso : 1", a separator block, then "B -
    ''' Erro".
    ''' </summary>
    Private Function TrataResultadoExportacao(resultadoExportacao As Dictionary(Of String, String)) As String
        If resultadoExportacao.Count = 0 Then Return "Não existem candidaturas a enviar."
        Dim logExclusoes As String = ""
        Dim enviadasComSucesso As Integer = 0
        Dim LogDeAvisosExportação As New System.Text.StringBuilder()
        For Each c In resultadoExportacao
            If c.Value.Trim.ToLower.Contains("sucesso") OrElse c.Value.Trim.ToLower.Contains("gravadas") Then
                enviadasComSucesso += 1
            Else
                logExclusoes += c.Key & " - " & c.Value & vbNewLine
            End If
        Next
        Dim msg As String = "Candidaturas enviadas com sucesso : " & enviadasComSucesso
        If logExclusoes <> "" Then
            LogDeAvisosExportação.AppendLine("")
            LogDeAvisosExportação.AppendLine("")
            LogDeAvisosExportação.AppendLine("##############################")
            LogDeAvisosExportação.AppendLine("")
            LogDeAvisosExportação.AppendLine("")
            LogDeAvisosExportação.AppendLine("")
            LogDeAvisosExportação.AppendLine("")
            LogDeAvisosExportação.AppendLine(logExclusoes)
        End If
        msg += LogDeAvisosExportação.ToString()
        Return msg
    End Function

#Region "Log"
    ''' <summary>
    ''' A portal sentence is added if any application came from the portal, and a matriculas
    ''' sentence if any did not, so a mixed list gets both. With only non-portal entries the text
    ''' starts with a line break, and an empty list logs an empty message.
    ''' </summary>
    Private Sub EnviaLogNovasCandidaturas()
        Dim msgLog As String = ""
        If Me.CandidaturasParaImportar.Any(Function(c) c.ImportadaDoPortal) Then
            msgLog = "Foram importadas candidaturas provenientes do portal da escola"
        End If
        If Me.CandidaturasParaImportar.Any(Function(c) c.ImportadaDoPortal = False) Then
            msgLog = msgLog & Environment.NewLine & "Foram importadas candidaturas provenientes das matriculas da escola"
        End If
        ' First() throws when AnoCurricular has no entry in AnosCurricularesV2.
        Dim descricaoAnoCurricular = InovarSisoDal.CentralCandidaturas.Listas.AnosCurricularesV2().Where(Function(x) x.Item1 = Me.AnoCurricular).First().Item2
        EnviaLog(msgLog, Me.AnoCurricular, descricaoAnoCurricular)
    End Sub

    ''' <summary>
    ''' The school year is sent as text and Tipo is fixed at 1; the log goes to the log endpoint
    ''' with the user name.
    ''' </summary>
    Private Sub EnviaLog(msgLog As String, codAnoCurricular As Integer, descricaoAnoCurricular As String)
        Dim log As New LogCandidaturas()
        log.CodigoAgrupamento = Me.CodigoAgrupamento
        log.CodigoMunicipio = Me.CodigoMunicipio
        log.DescricaoDoLog = msgLog
        log.LoginInovar = Me.UserName
        log.AnoLetivo = CStr(Me.AnoLetivo)
        log.Tipo = 1
        log.AnoCurricular = descricaoAnoCurricular
        log.CodAnoCurricular = codAnoCurricular
        CentralCandidaturasService.EnviaCandidaturas(CodigoMunicipio, AnoLetivo, CodigoAgrupamento, log, "/api/candidaturas/RecebeLog", Me.UserName)
    End Sub

#End Region

#Region "FuncoesDeGeracaoDeCandidaturas"
    ''' <summary>
    ''' Requests the previous school year's applications. Curricular year 1 widens the request to
    ''' years 1 to 4, and any other year asks only for itself. Only entries that
    ''' TrataCandidaturasDeContinuacao leaves are appended.
    ''' </summary>
    Private Sub GerarCandidaturasMatriculas()
        Dim AnoLetivoAnterior = Me.AnoLetivo - 1
        Dim anos As New List(Of Integer)
        If AnoCurricular = 1 Then
            anos.AddRange({1, 2, 3, 4})
        Else
            anos.Add(AnoCurricular)
        End If
        Dim candidaturasContinuacao = CentralCandidaturasService.PreparaEEnviaCandidaturasManuaisParaEnvio(CodigoMunicipio, AnoLetivoAnterior, CodigoAgrupamento, anos)
        Me.CandidaturasParaImportar.AddRange(TrataCandidaturasDeContinuacao(candidaturasContinuacao))
    End Sub

    ''' <summary>
    ''' Portal-imported system applications are matched to file applications by identification
    ''' number. Numbers judged identical by ComparaLinhas are collected, then every working-list
    ''' entry carrying one is removed in a single pass.
    ''' </summary>
    Private Sub TrataCandidaturasDoPortal()
        Dim apagarDoFicheiro As New List(Of String)
        Dim candidaturasDoPortalNoSistema As List(Of CandidaturaCab) = Me.CandidaturasNoSistema.Where(Function(x) x.ImportadaDoPortal).ToList()
        Dim identificacoesRelevantesDoSistema As String() = (From x In candidaturasDoPortalNoSistema Select x.NumeroDeIdentificacao).[Distinct]().ToArray()
        Dim candidaturasDoFicheiro As List(Of CandidaturaCab) = Me.CandidaturasParaImportar.Where(Function(x) x.NumeroDeIdentificacao.IsIn(identificacoesRelevantesDoSistema)).ToList()
        For Each candidatura In candidaturasDoFicheiro

            Dim temp = candidaturasDoPortalNoSistema.Find(Function(c) c.NumeroDeIdentificacao = candidatura.NumeroDeIdentificacao)
            If temp Is Nothing Then Continue For

            ComparaLinhas(candidatura.LinhasCandidatura, temp.LinhasCandidatura, apagarDoFicheiro)

        Next
        Me.CandidaturasParaImportar.RemoveAll(Function(x) apagarDoFicheiro.Contains(x.NumeroDeIdentificacao))
    End Sub

    Private Sub GeraAtualizacaoCabecalhoDaEscola(novaCandidatura As CandidaturaCab, candidaturaNoSistema As CandidaturaCab)
        GeraCabecalho(novaCandidatura, candidaturaNoSistema)

    End Sub

    ''' <summary>
    ''' Identity, year, municipality, special-needs, repetition and exclusion fields come from the
    ''' system record. School, birth date, provenance, previous-year grouping and all addresses come
    ''' from the new application, and the sending grouping is the controller's own. The result is
    ''' only queued.
    ''' </summary>
    Private Sub GeraCabecalho(novaCandidatura As CandidaturaCab, candidaturaNoSistema As CandidaturaCab)
        Dim dadosCabecalho = New DadosDoCabecalho
        dadosCabecalho.AnoLetivo = candidaturaNoSistema.AnoLetivo
        dadosCabecalho.CodigoEscola = novaCandidatura.CodigoEscolaAnoAnterior
        dadosCabecalho.CodigoMunicipio = candidaturaNoSistema.CodigoMunicipio
        dadosCabecalho.NumeroDeIdentificacao = candidaturaNoSistema.NumeroDeIdentificacao
        dadosCabecalho.DataNascimento = novaCandidatura.DataNascimento
        dadosCabecalho.NEECEI = candidaturaNoSistema.NeeCei
        dadosCabecalho.ReduzTurma = candidaturaNoSistema.NeeReduzTurma
        dadosCabecalho.PaisMenoresEEstudantes = candidaturaNoSistema.PaisEstudantesMenores
        dadosCabecalho.Repetente = candidaturaNoSistema.Repetente
        dadosCabecalho.ExcluidaDaSeriacao = candidaturaNoSistema.ExcluidaDaSeriacao
        dadosCabecalho.JustificacaoDaExclusao = candidaturaNoSistema.JustificacaoDaExclusao
        dadosCabecalho.Proveniencia = novaCandidatura.Proveniencia
        dadosCabecalho.CodigoAgrupamento = novaCandidatura.CodigoAgrupamentoAnoAnterior
        dadosCabecalho.CodigoAgrupamentoMISIEnvio = Me.CodigoAgrupamento
        dadosCabecalho.MoradaAlunos = novaCandidatura.MoaradaAluno
        dadosCabecalho.codPostalAluno = novaCandidatura.CodigoPostalAluno
        dadosCabecalho.LocalidadeAluno = novaCandidatura.LocalidadeAluno

        dadosCabecalho.MoradaTrabalhoEncEdu = novaCandidatura.MoaradaTrabalhoEncEduc
        dadosCabecalho.codPostalTrabalhoEncEdu = novaCandidatura.CodigoPostalTrabalhoEncEduc
        dadosCabecalho.LocalidadeTrabalhoEncEdu = novaCandidatura.LocalidadeTrabalhoEncEduc
        dadosCabecalho.MoradaEncEdu = novaCandidatura.MoaradaResidenciaEncEduc
        dadosCabecalho.codPostalMoradaEncEdu = novaCandidatura.CodigoPostalResidenciaEncEduc
        dadosCabecalho.LocalidadeMoradaEncEdu = novaCandidatura.LocalidadeResidenciaEncEduc
        Me.DadosCandidaturasAAtualizar.Add(dadosCabecalho)
    End Sub

    ''' <summary>
    ''' Matches by student name, against non-portal system applications of this grouping only. An
    ''' application counts as identical when every system line has a new line with the same
    ''' grouping, school, course and preference order; extra new lines do not count against it. For
    ''' identical ones a header update is queued and their entries are removed from the passed list,
    ''' which is modified in place and returned.
    ''' </summary>
    Private Function TrataCandidaturasDeContinuacao(ByVal candidaturasContinuacao As List(Of CandidaturaCab)) As List(Of CandidaturaCab)
        Dim apagarDoFicheiro As New List(Of String)
        Dim candidaturasDoSistema As List(Of CandidaturaCab) = Me.CandidaturasNoSistema.Where(Function(x) Not x.ImportadaDoPortal AndAlso
                                                                                     x.CodigoAgrupamentoMISIEnvio = CodigoAgrupamento).ToList()
        Dim nomesRelevantesDoSistema As String() = (From x In candidaturasDoSistema Select x.NomeAluno).[Distinct]().ToArray()
        Dim candidaturasDoFicheiro As List(Of CandidaturaCab) = candidaturasContinuacao.Where(Function(x) x.NomeAluno.IsIn(nomesRelevantesDoSistema)).ToList()
        For Each candidatura In candidaturasDoFicheiro

            ' With several system applications under one name, only the first found is compared.
            Dim temp = candidaturasDoSistema.Find(Function(c) c.NomeAluno = candidatura.NomeAluno)
            If temp Is Nothing Then Continue For
            Dim IntegralmenteIgual As Boolean = True

            'Tem as mesmas linhas?
            For Each c In temp.LinhasCandidatura
                Dim linhatemp = candidatura.LinhasCandidatura.Find(Function(l) l.CodigoAgrupamento = c.CodigoAgrupamento AndAlso
                                                                        l.CodigoEscola = c.CodigoEscola AndAlso l.CodigoCurso = c.CodigoCurso)
                If linhatemp Is Nothing Then
                    IntegralmenteIgual = False

                    ' Continues the inner line loop, so the remaining lines are still checked.
                    Continue For
                Else
                    If linhatemp.OrdemPreferencia = c.OrdemPreferencia AndAlso linhatemp.CodigoCurso = c.CodigoCurso Then

                        Continue For
                    Else
                        IntegralmenteIgual = False
                    End If
                End If
            Next
            If IntegralmenteIgual Then
                GeraAtualizacaoCabecalhoDaEscola(candidatura, temp)
                ' Removal is by name, so every entry for that student goes.
                candidaturasContinuacao.RemoveAll(Function(c) c.NomeAluno = candidatura.NomeAluno)
            End If
        Next
        Return candidaturasContinuacao
    End Function

    ''' <summary>
    ''' Each system line is looked up among the file lines by grouping, school and course. A
    ''' differing preference marks a difference and copies the system details into that file line,
    ''' which keeps them when resent. Example: system (A,1),(B,2) against file (A,1),(B,2) is
    ''' identical and its number is recorded. File lines (A,2),(B,1) differ, and both get the system
    ''' details copied, while a third file line also makes them differ.
    ''' </summary>
    Private Sub ComparaLinhas(ByRef linhasDoFicheiro As List(Of CandidaturaLinha), linhasDoSistema As List(Of CandidaturaLinha), ByRef candidaturasARemover As List(Of String))
        Dim IntegralmenteIgual As Boolean = True
        For Each c In linhasDoSistema
            Dim linhatemp = linhasDoFicheiro.Find(Function(l) l.CodigoAgrupamento = c.CodigoAgrupamento AndAlso
                                                                        l.CodigoEscola = c.CodigoEscola AndAlso l.CodigoCurso = c.CodigoCurso)
            If linhatemp Is Nothing Then
                IntegralmenteIgual = False

            Else
                If linhatemp.OrdemPreferencia = c.OrdemPreferencia Then

                    Continue For
                Else
                    IntegralmenteIgual = False
                    CopiarInformacaoLinha(linhatemp, c)
                End If
            End If
        Next
        If linhasDoFicheiro.Count > linhasDoSistema.Count Then IntegralmenteIgual = False


        If IntegralmenteIgual Then
            ' The number is read from the first file line, so this needs at least one.
            candidaturasARemover.Add(linhasDoFicheiro.First().NumeroDeIdentificacao)
        End If
    End Sub

    ''' <summary>
    ''' Copies influence-area, sibling and validation data; the file line's keys and preference
    ''' order stay unchanged.
    ''' </summary>
    Private Sub CopiarInformacaoLinha(ByRef linhaDoFicheiro As CandidaturaLinha, linhaDoSistema As CandidaturaLinha)
        linhaDoFicheiro.SitInfluenciaMoradaTrabalhoEncEduc = linhaDoSistema.SitInfluenciaMoradaTrabalhoEncEduc
        linhaDoFicheiro.SitInfluenciaMoradaResidenciaEncEduc = linhaDoSistema.SitInfluenciaMoradaResidenciaEncEduc
        linhaDoFicheiro.SitInfluenciaMoradaAluno = linhaDoSistema.SitInfluenciaMoradaAluno
        linhaDoFicheiro.AreaInfluenciaCasaEncEdu = linhaDoSistema.AreaInfluenciaCasaEncEdu
        linhaDoFicheiro.AreaInfluenciaCasaAluno = linhaDoSistema.AreaInfluenciaCasaAluno
        linhaDoFicheiro.AreaInfluenciaTrabalhoAluno = linhaDoSistema.AreaInfluenciaTrabalhoAluno
        linhaDoFicheiro.AreaInfluenciaTrabalhoEncEdu = linhaDoSistema.AreaInfluenciaTrabalhoEncEdu
        linhaDoFicheiro.FrequentouIpssDaArea = linhaDoSistema.FrequentouIpssDaArea
        linhaDoFicheiro.NomesIrmaos = linhaDoSistema.NomesIrmaos
        linhaDoFicheiro.AnosFreqIrmaos = linhaDoSistema.AnosFreqIrmaos
        linhaDoFicheiro.TemIrmaosNaEscola = linhaDoSistema.TemIrmaosNaEscola
        linhaDoFicheiro.Validada = linhaDoSistema.Validada
    End Sub

#End Region


    ''' <summary>
    ''' Runs only for the listed curricular years. It fetches process numbers of students who moved
    ''' on in the previous school year and deletes each one's current-year continuation application,
    ''' one service call per number.
    ''' </summary>
    Private Sub ApagaCandidaturasDealunosQueTransitaram()
        ' Despacho Normativo nº Dezembro de 2017,  N.º 198-A/2012, de 17 de dezembro
        ' Artigo 32.º ; ponto 6 ; Sempre que um aluno tenha reunido classificação bastante e existam vagas disponíveis no ano curricular seguinte, 
        '                          deve automaticamente ser assegurada a transição para este ano, sem necessidade de manifestação de preferências 

        If AnoCurricular.IsIn(5, 9, 11, 14) Then ' no caso dos 2 ciclos apenas são ultimos anos de cada Ciclo

            Dim anos As List(Of Integer) = {AnoCurricular}.ToList()
            Dim numeros = CentralCandidaturasService.daNumerosProcessoDeAlunosQueTransitaram(AnoLetivo - 1, anos)
            For Each numProcesso In numeros
                CentralCandidaturasService.ApagaCandidaturaDeContinuacao(numProcesso, AnoLetivo, CodigoAgrupamento, CodigoMunicipio, Me.AnoCurricular, Me.UserName)
            Next

        End If
    End Sub

End Class
