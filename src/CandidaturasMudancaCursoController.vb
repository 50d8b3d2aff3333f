' Turns an enrolled student into a single course-change application and sends it to the central
' applications service. LoadProcesso must run first. It validates the process number, finds the
' student's enrolment and current course, fills Candidatura with student, previous-school and
' guardian data, and stores the current course code in CodigoInternoCurso. AtribuirCursoEEnviar
' then replaces the application lines with one line for the chosen course and refuses the course
' already attended. It sends the application and turns the service's per-application results into
' a summary message, while DaCodigoPostal normalises the student and guardian postal codes.
Imports InovarDal
Imports InovarDal.DALENSINOBASICO
Imports InovarServices.GLOBAL_

Public Class CandidaturasMudancaCursoController

    ''' <summary>
    ''' Built by LoadProcesso and reused by AtribuirCursoEEnviar, so sending needs a prior
    ''' successful load.
    ''' </summary>
    Property Candidatura As InovarSisoDal.CentralCandidaturas.CandidaturaCab

    Private Property AnoLetivo As Integer
    Private Property CodigoMunicipio As Integer
    Private Property UserName As String

    ''' <summary>
    ''' Internal code of the course attended now, compared against the requested course before
    ''' sending; it stays 0 until a load succeeds.
    ''' </summary>
    Public Property CodigoInternoCurso As Integer


    Public Function LoadProcesso(processo As Integer, _anoLetivo As Integer, _codigoMunicipio As Integer, _username As String) As ResultadoOperacao
        AnoLetivo = _anoLetivo
        CodigoMunicipio = _codigoMunicipio
        UserName = _username
        ' The parameters are stored before validation, so even a rejected call overwrites the
        ' year, municipality and user name.
        If processo = 0 Then Return New ResultadoOperacao(False, "Número de processo em falta")
        If AnoLetivo = 0 Then Return New ResultadoOperacao(False, "Ano letivo em falta")

        Dim ra As New InovarDal.DALIDENT.IdentAluno(InovarDal.DALIDENT.IdentAluno.Columns.NumeroProcesso, processo)

        If ra.IsNew Then Return New ResultadoOperacao(False, "Número de processo inválido")

        ' The enrolment is looked up for the session's school year; a student with no enrolment
        ' there stops the load.
        Dim dtoMatriculaTurma As InovarServices.DTOMatriculaTurma = (New InovarServices.EnsinoBasico.MatriculasNovoLayoutService).DaMatriculaETurma(ra.Pk_IdentAluno, SessionHelper.AnoLetivo)
        If dtoMatriculaTurma Is Nothing Then Return New ResultadoOperacao(False, "Aluno sem matrícula no ano letivo " & AnoLetivo.ToString & "/" & (AnoLetivo + 1).ToString)

        Dim dtoAluno As InovarServices.EnsinoBasico.MatriculaService.MatriculaAlunoCurso = New InovarServices.EnsinoBasico.MatriculaService().GetAlunoCurso(dtoMatriculaTurma.Pk_Matricula)
        Dim cursoFrequentado As New Curso(dtoAluno.fkCurso)

        CodigoInternoCurso = cursoFrequentado.Codigo_Interno
        'mapear para as candidaturas
        Candidatura = New InovarSisoDal.CentralCandidaturas.CandidaturaCab()
        Candidatura.CodigoMunicipio = CodigoMunicipio

        Candidatura.PkAluno = ra.Pk_IdentAluno
        Candidatura.NumeroDeIdentificacao = CStr(ra.NFiscal)
        Candidatura.Processo = ra.NumeroProcesso

        Candidatura.NomeAluno = ra.Nome
        Candidatura.MoaradaAluno = ra.Residencia
        Dim t_codigos_postai As New DALMISI.T_Codigos_Postai(ra.Id_Codigo_Postal)
        Dim util As New UtilService
        ' Missing code parts become empty strings, so an address with no postal code joins to just
        ' "-", which DaCodigoPostal turns into an empty value.
        Candidatura.CodigoPostalAluno = DaCodigoPostal(util.TryGetValue(t_codigos_postai.Codigo, "") & "-" & util.TryGetValue(t_codigos_postai.CP3, ""))

        Candidatura.LocalidadeAluno = util.TryGetValue(t_codigos_postai.Localidade, "")
        Candidatura.DataNascimento = ra.Nascimento

        'esta na candidatura estamos dar baixa do aluno nesta escola e matricula-lo numa outra...tentando enganar o sistema centrla
        Candidatura.AnoLetivo = AnoLetivo + 1

        'Para ganha tempo estamos a considerar que o aluno pode ter vindo de qualquer escola publica do país. Caso necessário criar ecrã para capturar essa informação.
        'O ano anterior do aluno é na prática o actual
        Dim codigoEscolaAnoAnterior As Integer = CInt(New DALIDENT.EscolasAgrupamento(dtoMatriculaTurma.Fk_Escola).CodigoEscolaMISI)
        ' A school with no grouping id yields 0 here and is then used as its own grouping.
        Dim codigoAgrupamentoAnoAnterior As Integer = (New DALMISI.Escolas_Misi(DALMISI.Escolas_Misi.Columns.Cod_Escola, codigoEscolaAnoAnterior)).Agrup_Id
        If codigoAgrupamentoAnoAnterior = 0 Then codigoAgrupamentoAnoAnterior = codigoEscolaAnoAnterior
        Candidatura.CodigoEscolaAnoAnterior = codigoEscolaAnoAnterior
        Candidatura.CodigoAgrupamentoAnoAnterior = codigoAgrupamentoAnoAnterior

        ' The previous-year grouping is also the grouping the application is sent from.
        Candidatura.CodigoAgrupamentoMISIEnvio = codigoAgrupamentoAnoAnterior
        Candidatura.Proveniencia = "Escola pública do concelho"
        Candidatura.NeeCei = dtoMatriculaTurma.CEI
        Candidatura.NeeReduzTurma = dtoMatriculaTurma.RedutorTurma

        'dados encarregado de educação
        Dim matricula As New Matricula(dtoMatriculaTurma.Pk_Matricula)
        Dim dtoEE = New InovarServices.EnsinoBasico.MatriculaService().DaDadosEncarregadoEducacao(matricula.Fk_EncarregadoEducacao)
        Candidatura.NomeEncEduc = dtoEE.Nome

        Candidatura.DocumentoIDEncEduc = dtoEE.Nif

        Dim infoEE = InovarServices.MatriculaQuestionarios.MatriculasDadosExtra_Service.GetRegistoDadosEE(ra.Pk_IdentAluno, SessionHelper.AnoLetivo)

        Dim cp4Trabalho = DaCodigoPostal(infoEE.CodPostalTrabalho)
        ' Postal code and locality from the questionnaire are copied only when a postal code is
        ' found; the locality is the questionnaire text with that code removed, e.g. 4700-123
        ' Braga gives Braga.
        If Not String.IsNullOrWhiteSpace(cp4Trabalho) Then Candidatura.CodigoPostalTrabalhoEncEduc = cp4Trabalho

        If Not String.IsNullOrWhiteSpace(cp4Trabalho) Then Candidatura.LocalidadeTrabalhoEncEduc = infoEE.CodPostalTrabalho.Replace(cp4Trabalho, "").Trim()
        If Not String.IsNullOrWhiteSpace(infoEE.MoradaTrabalho) Then Candidatura.MoaradaTrabalhoEncEduc = infoEE.MoradaTrabalho

        Dim cp4Residencia = DaCodigoPostal(infoEE.CodPostal)
        If Not String.IsNullOrWhiteSpace(cp4Residencia) Then Candidatura.CodigoPostalResidenciaEncEduc = cp4Residencia
        If Not String.IsNullOrWhiteSpace(cp4Residencia) Then Candidatura.LocalidadeResidenciaEncEduc = infoEE.CodPostal.Replace(cp4Residencia, "").Trim()
        If Not String.IsNullOrWhiteSpace(infoEE.Morada) Then Candidatura.MoaradaResidenciaEncEduc = infoEE.Morada

        ' Falls back to the guardian's own record only when a guardian exists and no residence
        ' locality came from the questionnaire, and then overwrites the postal code, address and
        ' locality together.
        If dtoEE.PK_EncarregadoEducacao > 0 AndAlso String.IsNullOrWhiteSpace(Candidatura.LocalidadeResidenciaEncEduc) Then
            Candidatura.CodigoPostalResidenciaEncEduc = DaCodigoPostal(dtoEE.CP4 & "-" & dtoEE.CP3)
            Candidatura.MoaradaResidenciaEncEduc = dtoEE.Residencia
            Candidatura.LocalidadeResidenciaEncEduc = dtoEE.Localidade
        End If

        Return New ResultadoOperacao(True, "")
    End Function

    Public Function AtribuirCursoEEnviar(codigoCurso As Integer, nomeCurso As String, disciplinas As List(Of String), codigoEscola As Integer) As ResultadoOperacao

        ' Clearing first makes every send carry exactly one line, even when the method is called
        ' again for another course.
        Candidatura.LinhasCandidatura.Clear()

        If codigoCurso = CodigoInternoCurso Then
            Dim ro As New ResultadoOperacao()
            ro.Mensagem = "Curso de candiatura igual ao curso frequentado pelo aluno."
            ro.Sucesso = False
            Return ro
        End If

        Dim linha As New InovarSisoDal.CentralCandidaturas.CandidaturaLinha
        linha.AnoCurricular = 14 'Antes do inicio escolar
        linha.AnoLetivo = Candidatura.AnoLetivo
        ' The line points to the grouping of the school attended now, while the requested school
        ' is given separately through codigoEscola.
        linha.CodigoAgrupamento = Candidatura.CodigoAgrupamentoAnoAnterior
        linha.CodigoEscola = codigoEscola
        linha.CodigoMunicipio = CodigoMunicipio
        linha.DisciplinasDesejadas = disciplinas
        linha.NomeCurso = nomeCurso
        linha.CodigoCurso = codigoCurso
        ' A single preference, so this application has no neighbouring preferences.
        linha.OrdemPreferencia = 1

        Candidatura.LinhasCandidatura.Add(linha)

        Dim candidaturas As New List(Of InovarSisoDal.CentralCandidaturas.CandidaturaCab)
        candidaturas.Add(Candidatura)
        ' The list holds only this application and is sent under the municipality and sending
        ' grouping set by LoadProcesso; the result maps each key to a service message.
        Dim resultadoExportacao = CentralCandidaturasService.EnviaCandidaturasV2(Candidatura.CodigoMunicipio, Candidatura.CodigoAgrupamentoMISIEnvio, candidaturas, AnoLetivo, UserName, Nothing)

        Dim resultadoOperacao As New ResultadoOperacao

        ' Sucesso is True whenever the send returns, so failures reported by the service appear
        ' only in Mensagem.
        resultadoOperacao.Sucesso = True
        resultadoOperacao.Mensagem = TrataResultadoExportacao(resultadoExportacao)

        Return resultadoOperacao

    End Function

    Private Function DaCodigoPostal(codPostal As String) As String
        If codPostal Is Nothing Then Return ""

        ' The first pattern needs four digits, a dash and three digits; the second is tried only
        ' when the first finds nothing, and its match is padded with -000.
        Dim codigosPostaisCorretos As New System.Text.RegularExpressions.Regex("\d{4}(-\d{3})")
        Dim codigosPostaisIncorretosDeQuatroDigitos As New System.Text.RegularExpressions.Regex("\d{4}")

        Dim t = codigosPostaisCorretos.Matches(codPostal)

        ' Only the first match is kept, e.g. 4700-123 Braga gives 4700-123 and 4700 Braga gives
        ' 4700-000; text with no run of four digits gives an empty string.
        If t.Count > 0 Then Return t(0).Value

        Dim i = codigosPostaisIncorretosDeQuatroDigitos.Matches(codPostal)
        If i.Count > 0 Then Return i(0).Value & "-000"

        Return ""
    End Function

    Public Function EscolasAgrupamento() As List(Of DALIDENT.EscolasAgrupamento)
        ' Returns only schools whose Activa column equals 1.
        Return DALIDENT.DB.Select().From(DALIDENT.EscolasAgrupamento.Schema).Where(DALIDENT.EscolasAgrupamento.Columns.Activa).IsEqualTo(1).ExecuteAsCollection(Of DALIDENT.EscolasAgrupamentoCollection).ToList
    End Function
    Private Function TrataResultadoExportacao(resultadoExportacao As Dictionary(Of String, String)) As String

        If resultadoExportacao.Count = 0 Then
            Return "Não existem candidaturas a enviar."
        End If

        Dim listaErros As String = ""

        Dim candidaturasSucesso As Integer = 0
        For Each chave In resultadoExportacao.Keys
            ' A result counts as sent when its text contains sucesso or gravadas in any letter
            ' case; every other entry is listed as key - message on its own line.
            If resultadoExportacao(chave).Trim.ToLower.Contains("sucesso") = True OrElse
                    resultadoExportacao(chave).Trim.ToLower.Contains("gravadas") = True Then
                candidaturasSucesso += 1
            Else
                listaErros &= chave & " - " & resultadoExportacao(chave) & vbNewLine
            End If
        Next

        ' Example: results A = Gravadas and B = Erro give a count of 1, followed by the separator
        ' block and the line B - Erro.
        Dim msg = "Candidaturas enviadas com sucesso : " & candidaturasSucesso

        If listaErros <> "" Then
            Dim builder As New System.Text.StringBuilder
            builder.AppendLine("")
            builder.AppendLine("")
            builder.AppendLine("##############################")
            builder.AppendLine("")
            builder.AppendLine("")
            builder.AppendLine("")
            builder.AppendLine("")
            builder.AppendLine(listaErros)
            msg &= builder.ToString
        End If

        Return msg
    End Function


End Class
