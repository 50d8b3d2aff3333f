' Stands in for the municipal enrolment central: the paths it serves. Every request must carry the
' header apikey of the settings (else 401 and nothing is done); what is sent is kept in
' {data}/central-data.json, saved after every change, and every answer comes from that state.

''' <summary>The central's answer to one request: a status and a value written as JSON.</summary>
Public Class Resposta
    Public Property Status As Integer
    Public Property Corpo As Object

    Public Sub New(status As Integer, corpo As Object)
        Me.Status = status
        Me.Corpo = corpo
    End Sub
End Class

''' <summary>One request as the handlers see it: its method, path segments, headers and body.</summary>
Public Class Pedido
    Public Property Metodo As String
    Public Property Segmentos As String()
    Public Property Cabecalhos As Specialized.NameValueCollection
    Public Property Corpo As String

    Public Function Cabecalho(nome As String) As String
        Return If(Cabecalhos(nome), "").Trim()
    End Function

    Public Function CabecalhoInteiro(nome As String) As Integer
        Dim valor As Integer
        Integer.TryParse(Cabecalho(nome), valor)
        Return valor
    End Function

    ''' <summary>The path segment after the action (0 is the first parameter), "" when missing.</summary>
    Public Function Parametro(indice As Integer) As String
        Dim i = indice + 3
        Return If(i < Segmentos.Length, Segmentos(i), "")
    End Function

    Public Function ParametroInteiro(indice As Integer) As Integer
        Dim valor As Integer
        Integer.TryParse(Parametro(indice), valor)
        Return valor
    End Function
End Class

Public Class Servidor

    Private Const MensagemAdiamento As String = "Adiamento de ingresso aceite."
    Private Shared ReadOnly Prefixos As String() = {"CC ", "BI ", "PA ", "AR "}

    Private ReadOnly definicoes As Definicoes
    Private ReadOnly estado As EstadoCentral
    Private ReadOnly trinco As New Object
    Public ReadOnly Property CaminhoEstado As String

    Public Sub New(definicoes As Definicoes, pastaDados As String)
        Me.definicoes = definicoes
        Directory.CreateDirectory(pastaDados)
        CaminhoEstado = Path.Combine(Path.GetFullPath(pastaDados), "central-data.json")
        If File.Exists(CaminhoEstado) Then
            estado = Json.Le(Of EstadoCentral)(File.ReadAllText(CaminhoEstado))
        End If
        If estado Is Nothing Then estado = New EstadoCentral
        If estado.Candidaturas Is Nothing Then estado.Candidaturas = New List(Of CandidaturaCab)
        If estado.Logs Is Nothing Then estado.Logs = New List(Of LogRecebido)
        If estado.Anexos Is Nothing Then estado.Anexos = New List(Of Ficheiro)
        If estado.Escolas Is Nothing Then estado.Escolas = New List(Of Escola)
        If estado.Listas Is Nothing Then estado.Listas = New List(Of Ficheiro)
        For Each c In estado.Candidaturas
            If c.LinhasCandidatura Is Nothing Then c.LinhasCandidatura = New List(Of CandidaturaLinha)
        Next
    End Sub

    ''' <summary>Answers one request (called on a pool thread; the state is used under a lock).</summary>
    Public Sub Atende(contexto As HttpListenerContext)
        Dim resposta As Resposta
        Dim pedido As Pedido = Nothing
        Try
            Dim corpo As String
            Using leitor As New StreamReader(contexto.Request.InputStream, Encoding.UTF8)
                corpo = leitor.ReadToEnd()
            End Using
            Dim segmentos = contexto.Request.Url.AbsolutePath.Split({"/"c}, StringSplitOptions.RemoveEmptyEntries).
                Select(Function(s) Uri.UnescapeDataString(s)).ToArray()
            pedido = New Pedido With {.Metodo = contexto.Request.HttpMethod.ToUpperInvariant(), .Segmentos = segmentos,
                                      .Cabecalhos = contexto.Request.Headers, .Corpo = corpo}
            If pedido.Cabecalho("apikey") <> definicoes.ApiKey OrElse String.IsNullOrEmpty(definicoes.ApiKey) Then
                resposta = New Resposta(401, "Chave da API inválida.")
            Else
                SyncLock trinco
                    resposta = Encaminha(pedido)
                End SyncLock
            End If
        Catch ex As Exception
            resposta = New Resposta(500, ex.Message)
            Console.Error.WriteLine(ex.ToString())
        End Try
        Try
            Dim bytes = Encoding.UTF8.GetBytes(Json.Escreve(resposta.Corpo))
            contexto.Response.StatusCode = resposta.Status
            contexto.Response.ContentType = "application/json; charset=utf-8"
            contexto.Response.ContentLength64 = bytes.Length
            contexto.Response.OutputStream.Write(bytes, 0, bytes.Length)
            contexto.Response.OutputStream.Close()
        Catch ex As Exception
            Console.Error.WriteLine(ex.ToString())
        End Try
        Console.WriteLine("{0:HH:mm:ss} {1} {2} -> {3}", Date.Now, contexto.Request.HttpMethod, contexto.Request.Url.PathAndQuery, resposta.Status)
    End Sub

    Private Shared Function Ok(valor As Object) As Resposta
        Return New Resposta(200, valor)
    End Function

    Private Shared Function NaoEncontrado(mensagem As String) As Resposta
        Return New Resposta(404, mensagem)
    End Function

    Private Shared Function Invalido(mensagem As String) As Resposta
        Return New Resposta(400, mensagem)
    End Function

    Private Sub Grava()
        Dim temporario = CaminhoEstado & ".tmp"
        File.WriteAllText(temporario, Json.Escreve(estado))
        If File.Exists(CaminhoEstado) Then File.Delete(CaminhoEstado)
        File.Move(temporario, CaminhoEstado)
    End Sub

    ''' <summary>The request's body as T; Nothing when it is empty or not JSON of that shape.</summary>
    Private Shared Function Corpo(Of T As Class)(pedido As Pedido) As T
        If String.IsNullOrWhiteSpace(pedido.Corpo) Then Return Nothing
        Try
            Return Json.Le(Of T)(pedido.Corpo)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Private Function Encaminha(pedido As Pedido) As Resposta
        Dim s = pedido.Segmentos
        If s.Length < 2 OrElse Not s(0).Equals("api", StringComparison.OrdinalIgnoreCase) Then Return NaoEncontrado("Caminho desconhecido.")
        Dim controlador = s(1).ToLowerInvariant()
        Dim acao = If(s.Length > 2, s(2).ToLowerInvariant(), "")
        Select Case controlador
            Case "configuracao"
                If s.Length = 2 Then Return Configuracao()
            Case "candidaturas"
                Select Case acao
                    Case "recebecandidatura" : Return RecebeCandidatura(pedido)
                    Case "getforanoletivo" : Return GetForAnoLetivo(pedido)
                    Case "getbyid" : Return GetByID(pedido)
                    Case "validacandidatura" : Return ValidaCandidatura(pedido)
                    Case "marcacolucacaonalinha" : Return MarcaColocacaoNaLinha(pedido)
                    Case "atualizalinhacandidatura" : Return AtualizaLinhaCandidatura(pedido)
                    Case "getalunosparafora" : Return GetAlunosParaFora(pedido)
                    Case "atualizadadoscandidatura" : Return AtualizaDadosCandidatura(pedido, False)
                    Case "corrigedadoscandidaturainovaralunos" : Return AtualizaDadosCandidatura(pedido, True)
                    Case "recebelog" : Return RecebeLog(pedido)
                    Case "getlogimportacao" : Return GetLogImportacao(pedido)
                    Case "updateescalao" : Return UpdateEscalao(pedido)
                    Case "gethashes" : Return GetHashes(pedido)
                    Case "deletebyidportal" : Return DeleteByIdPortal(pedido)
                    Case "adiaringresso" : Return AdiarIngresso(pedido)
                    Case "apagacontinuacao" : Return ApagaContinuacao(pedido)
                    Case "savertp" : Return SaveRTP(pedido)
                    Case "deletertp" : Return DeleteRTP(pedido)
                    Case "getrtp" : Return GetRTP(pedido)
                    Case "fundecomcandidaturadoportal" : Return FundeComCandidaturaDoPortal(pedido)
                    Case "mudaescoladaslinhas" : Return MudaEscolaDasLinhas(pedido)
                End Select
            Case "areasinfluencia"
                Select Case acao
                    Case "setareainfluenciaresidenciaee" : Return MarcaSituacao(pedido, AddressOf ResidenciaEE, SITUACAOINFLUENCIA.INFLUENTE)
                    Case "setareainfluenciatrabalhoee" : Return MarcaSituacao(pedido, AddressOf TrabalhoEE, SITUACAOINFLUENCIA.INFLUENTE)
                    Case "setareainfluenciaresidenciaaluno" : Return MarcaSituacao(pedido, AddressOf ResidenciaAluno, SITUACAOINFLUENCIA.INFLUENTE)
                    Case "setreclamacaoresidenciaee" : Return MarcaSituacao(pedido, AddressOf ResidenciaEE, SITUACAOINFLUENCIA.RECLAMADA)
                    Case "setreclamacaotrabalhoee" : Return MarcaSituacao(pedido, AddressOf TrabalhoEE, SITUACAOINFLUENCIA.RECLAMADA)
                    Case "setreclamacaoresidenciaaluno" : Return MarcaSituacao(pedido, AddressOf ResidenciaAluno, SITUACAOINFLUENCIA.RECLAMADA)
                End Select
            Case "reclamacao"
                Select Case acao
                    Case "removeareainfluenciaereclamacaoresidenciaee" : Return MarcaSituacao(pedido, AddressOf ResidenciaEE, SITUACAOINFLUENCIA.NAO)
                    Case "removeareainfluenciaereclamacaotrabalhoee" : Return MarcaSituacao(pedido, AddressOf TrabalhoEE, SITUACAOINFLUENCIA.NAO)
                    Case "removeareainfluenciaereclamacaoresidenciaaluno" : Return MarcaSituacao(pedido, AddressOf ResidenciaAluno, SITUACAOINFLUENCIA.NAO)
                    Case "getreclamacoes" : Return GetReclamacoes(pedido)
                End Select
            Case "comparador"
                Select Case acao
                    Case "daofertas" : Return DaOfertas(pedido)
                    Case "dacandidaturas" : Return DaCandidaturas(pedido)
                End Select
            Case "escolas"
                Select Case acao
                    Case "updateschools" : Return UpdateSchools(pedido)
                    Case "daescolas" : Return Ok(estado.Escolas.OrderBy(Function(e) e.codigo).ToList())
                End Select
            Case "ficheiros"
                Select Case acao
                    Case "publica" : Return Publica(pedido)
                    Case "getlista" : Return GetLista(pedido)
                    Case "getficheiro" : Return GetFicheiro(pedido)
                End Select
        End Select
        Return NaoEncontrado("Caminho desconhecido.")
    End Function

#Region "Configuration"

    Private Function Configuracao() As Resposta
        Return Ok(New Configuracao With {
            .AnoLetivo = definicoes.AnoLetivo,
            .CodigoMunicipio = definicoes.CodigoMunicipio,
            .NomeMunicipio = definicoes.NomeMunicipio,
            .Agrupamentos = If(definicoes.Agrupamentos, New List(Of Integer)),
            .Periodos = If(definicoes.Periodos, New List(Of Periodo))})
    End Function

#End Region

#Region "Applications"

    Private Function Candidatura(id As Integer) As CandidaturaCab
        Return estado.Candidaturas.FirstOrDefault(Function(c) c.Id = id)
    End Function

    Private Shared Function Igual(a As String, b As String) As Boolean
        Return String.Equals(If(a, "").Trim(), If(b, "").Trim(), StringComparison.OrdinalIgnoreCase)
    End Function

    Private Shared Function TemLinha(c As CandidaturaCab, condicao As Func(Of CandidaturaLinha, Boolean)) As Boolean
        Return c.LinhasCandidatura IsNot Nothing AndAlso c.LinhasCandidatura.Any(condicao)
    End Function

    Private Function RecebeCandidatura(pedido As Pedido) As Resposta
        Dim nova = Corpo(Of CandidaturaCab)(pedido)
        If nova Is Nothing Then Return Invalido("Candidatura ilegível.")
        If String.IsNullOrWhiteSpace(nova.NumeroDeIdentificacao) Then Return Invalido("Candidatura sem número de identificação.")
        If nova.LinhasCandidatura Is Nothing OrElse nova.LinhasCandidatura.Count = 0 Then Return Invalido("Candidatura sem linhas de preferência.")

        nova.NumeroDeIdentificacao = nova.NumeroDeIdentificacao.Trim()
        If nova.AnoLetivo = 0 Then nova.AnoLetivo = pedido.CabecalhoInteiro("AnoLetivo")
        If nova.AnoLetivo = 0 Then nova.AnoLetivo = definicoes.AnoLetivo
        If nova.CodigoMunicipio = 0 Then nova.CodigoMunicipio = pedido.CabecalhoInteiro("codigomunicipio")
        If nova.CodigoMunicipio = 0 Then nova.CodigoMunicipio = definicoes.CodigoMunicipio
        If nova.CodigoAgrupamentoMISIEnvio = 0 Then nova.CodigoAgrupamentoMISIEnvio = pedido.CabecalhoInteiro("codigoagrupamento")

        Dim existente As CandidaturaCab
        If Not String.IsNullOrWhiteSpace(nova.IdMatriculaDoPortal) Then
            existente = estado.Candidaturas.FirstOrDefault(Function(c) c.AnoLetivo = nova.AnoLetivo AndAlso Igual(c.IdMatriculaDoPortal, nova.IdMatriculaDoPortal))
        Else
            existente = estado.Candidaturas.FirstOrDefault(Function(c) c.AnoLetivo = nova.AnoLetivo AndAlso
                                                               Igual(c.NumeroDeIdentificacao, nova.NumeroDeIdentificacao) AndAlso
                                                               c.CodigoAgrupamentoMISIEnvio = nova.CodigoAgrupamentoMISIEnvio)
        End If

        For Each linha In nova.LinhasCandidatura
            estado.UltimoIdLinha += 1
            linha.Id = estado.UltimoIdLinha
            If String.IsNullOrWhiteSpace(linha.NumeroDeIdentificacao) Then linha.NumeroDeIdentificacao = nova.NumeroDeIdentificacao
            If linha.AnoLetivo = 0 Then linha.AnoLetivo = nova.AnoLetivo
            If linha.CodigoMunicipio = 0 Then linha.CodigoMunicipio = nova.CodigoMunicipio
            If linha.DisciplinasDesejadas Is Nothing Then linha.DisciplinasDesejadas = New List(Of String)
            ' EhSuperior: the line is for the 1st year (code 5), whose entry AdiarIngresso defers.
            linha.EhSuperior = linha.AnoCurricular = 5
        Next

        Dim mensagem As String
        If existente IsNot Nothing Then
            nova.Id = existente.Id
            estado.Candidaturas(estado.Candidaturas.IndexOf(existente)) = nova
            mensagem = "Candidatura atualizada com sucesso"
        Else
            estado.UltimoIdCandidatura += 1
            nova.Id = estado.UltimoIdCandidatura
            estado.Candidaturas.Add(nova)
            mensagem = "Candidatura gravada com sucesso"
        End If
        Grava()
        Return Ok(mensagem)
    End Function

    Private Function GetForAnoLetivo(pedido As Pedido) As Resposta
        Dim agrupamento = pedido.ParametroInteiro(0)
        Dim anoLetivo = pedido.ParametroInteiro(1)
        Dim anoCurricular = pedido.ParametroInteiro(2)
        Return Ok(estado.Candidaturas.Where(Function(c) c.AnoLetivo = anoLetivo AndAlso
                                                TemLinha(c, Function(l) l.CodigoAgrupamento = agrupamento AndAlso l.AnoCurricular = anoCurricular)).ToList())
    End Function

    Private Function GetByID(pedido As Pedido) As Resposta
        Dim c = Candidatura(pedido.CabecalhoInteiro("id"))
        If c Is Nothing Then Return NaoEncontrado("Candidatura inexistente.")
        Return Ok(c)
    End Function

    Private Shared Function Verdadeiro(texto As String) As Boolean
        Dim valor As Boolean
        If Boolean.TryParse(texto, valor) Then Return valor
        Return texto = "1"
    End Function

    Private Function ValidaCandidatura(pedido As Pedido) As Resposta
        Dim c = Candidatura(pedido.CabecalhoInteiro("id"))
        If c Is Nothing Then Return NaoEncontrado("Candidatura inexistente.")
        Dim validada = Verdadeiro(pedido.Cabecalho("estado"))
        Dim agrupamento = pedido.CabecalhoInteiro("codigoagrupamento")
        For Each linha In c.LinhasCandidatura.Where(Function(l) l.CodigoAgrupamento = agrupamento)
            linha.Validada = validada
        Next
        Grava()
        Return Ok(True)
    End Function

    Private Function MarcaColocacaoNaLinha(pedido As Pedido) As Resposta
        Dim id = pedido.CabecalhoInteiro("id")
        Dim linha = estado.Candidaturas.SelectMany(Function(c) c.LinhasCandidatura).FirstOrDefault(Function(l) l.Id = id)
        If linha Is Nothing Then Return NaoEncontrado("Linha de candidatura inexistente.")
        linha.Colocada = Verdadeiro(pedido.Cabecalho("colocado"))
        Grava()
        Return Ok(True)
    End Function

    ''' <summary>Puts the line sent (JSON) in the place of the line of the same id.</summary>
    Private Function AtualizaLinhaCandidatura(pedido As Pedido) As Resposta
        Dim nova = Corpo(Of CandidaturaLinha)(pedido)
        If nova Is Nothing Then Return Invalido("Linha ilegível.")
        Dim c = estado.Candidaturas.FirstOrDefault(Function(x) TemLinha(x, Function(l) l.Id = nova.Id))
        If c Is Nothing Then Return NaoEncontrado("Linha de candidatura inexistente.")
        If nova.DisciplinasDesejadas Is Nothing Then nova.DisciplinasDesejadas = New List(Of String)
        nova.EhSuperior = nova.AnoCurricular = 5
        c.LinhasCandidatura(c.LinhasCandidatura.FindIndex(Function(l) l.Id = nova.Id)) = nova
        Grava()
        Return Ok("Linha atualizada com sucesso")
    End Function

    ''' <summary>The identification number without its 3-character type prefix ("CC ", "BI ", "PA ", "AR "), if it has one.</summary>
    Private Shared Function SemPrefixo(numero As String) As String
        numero = If(numero, "").Trim()
        If numero.Length > 3 AndAlso Prefixos.Any(Function(p) numero.StartsWith(p, StringComparison.OrdinalIgnoreCase)) Then
            Return numero.Substring(3).Trim()
        End If
        Return numero
    End Function

    ''' <summary>
    ''' The forms under which the program may name this identification number: as it is, without
    ''' its type prefix, and (for "CC " and "BI ", whose numbers the program cuts to 8 characters)
    ''' cut to 8 characters with and without the prefix.
    ''' </summary>
    Private Shared Function FormasDoNumero(numero As String) As IEnumerable(Of String)
        numero = If(numero, "").Trim()
        Dim formas As New List(Of String) From {numero, SemPrefixo(numero)}
        Dim prefixo = If(numero.Length > 3, numero.Substring(0, 3).ToUpperInvariant(), "")
        If prefixo = "CC " OrElse prefixo = "BI " Then
            Dim curto = SemPrefixo(numero)
            If curto.Length > 8 Then curto = curto.Substring(0, 8)
            formas.Add(curto)
            formas.Add(prefixo & curto)
        End If
        Return formas
    End Function

    Private Function GetAlunosParaFora(pedido As Pedido) As Resposta
        Dim p = Corpo(Of PedidoAlunosParaFora)(pedido)
        If p Is Nothing Then Return Invalido("Pedido ilegível.")
        Dim procurados As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        For Each n In If(p.lNifs, New List(Of String))
            If String.IsNullOrWhiteSpace(n) Then Continue For
            procurados.Add(n.Trim())
            procurados.Add(SemPrefixo(n))
        Next
        Return Ok(estado.Candidaturas.Where(Function(c) c.AnoLetivo = p.anoLetivo AndAlso
                                                FormasDoNumero(c.NumeroDeIdentificacao).Any(Function(f) f <> "" AndAlso procurados.Contains(f)) AndAlso
                                                TemLinha(c, Function(l) l.AnoCurricular = p.anoCurricular AndAlso l.CodigoAgrupamento <> p.codigoAgrupamento)).ToList())
    End Function

    ''' <summary>
    ''' Copies a header update onto the application(s) of that identification number and school
    ''' year. Members of the same name are copied as they come; the others go to the member they
    ''' stand for (CodigoAgrupamento and CodigoEscola are the previous year's, NEECEI is NeeCei, the
    ''' addresses are the Moarada* ones, …). A text that was not sent (null), a process number 0 and
    ''' an unset birth date leave the application's value as it was; the identification number,
    ''' school year, municipality and sending group are what finds the application and are kept.
    ''' </summary>
    Private Function AtualizaDadosCandidatura(pedido As Pedido, correcao As Boolean) As Resposta
        Dim d = Corpo(Of DadosDoCabecalho)(pedido)
        If d Is Nothing Then Return Invalido("Dados ilegíveis.")
        Dim anoLetivo = If(d.AnoLetivo <> 0, d.AnoLetivo, pedido.CabecalhoInteiro("AnoLetivo"))
        Dim alvo = estado.Candidaturas.Where(Function(c) c.AnoLetivo = anoLetivo AndAlso Igual(c.NumeroDeIdentificacao, d.NumeroDeIdentificacao)).ToList()
        If alvo.Count = 0 Then Return NaoEncontrado("Candidatura inexistente.")
        For Each c In alvo
            If d.Processo <> 0 Then c.Processo = d.Processo
            If d.DataNascimento <> Date.MinValue Then c.DataNascimento = d.DataNascimento
            If d.Proveniencia IsNot Nothing Then c.Proveniencia = d.Proveniencia
            c.CodigoAgrupamentoAnoAnterior = d.CodigoAgrupamento
            c.CodigoEscolaAnoAnterior = d.CodigoEscola
            c.NeeCei = d.NEECEI
            c.NeeReduzTurma = d.ReduzTurma
            c.PaisEstudantesMenores = d.PaisMenoresEEstudantes
            c.Repetente = d.Repetente
            c.EscalaoAbonoFamilia = d.EscalaoAbonoFamilia
            c.CandidaturaTardia = d.CandidaturaTardia
            c.EncarregadoDelegadoNaoResidente = d.EEDelegadoNaoResidente
            c.ExcluidaDaSeriacao = d.ExcluidaDaSeriacao
            If d.JustificacaoDaExclusao IsNot Nothing Then c.JustificacaoDaExclusao = d.JustificacaoDaExclusao
            If d.MoradaAlunos IsNot Nothing Then c.MoaradaAluno = d.MoradaAlunos
            If d.codPostalAluno IsNot Nothing Then c.CodigoPostalAluno = d.codPostalAluno
            If d.LocalidadeAluno IsNot Nothing Then c.LocalidadeAluno = d.LocalidadeAluno
            If d.MoradaEncEdu IsNot Nothing Then c.MoaradaResidenciaEncEduc = d.MoradaEncEdu
            If d.codPostalMoradaEncEdu IsNot Nothing Then c.CodigoPostalResidenciaEncEduc = d.codPostalMoradaEncEdu
            If d.LocalidadeMoradaEncEdu IsNot Nothing Then c.LocalidadeResidenciaEncEduc = d.LocalidadeMoradaEncEdu
            If d.MoradaTrabalhoEncEdu IsNot Nothing Then c.MoaradaTrabalhoEncEduc = d.MoradaTrabalhoEncEdu
            If d.codPostalTrabalhoEncEdu IsNot Nothing Then c.CodigoPostalTrabalhoEncEduc = d.codPostalTrabalhoEncEdu
            If d.LocalidadeTrabalhoEncEdu IsNot Nothing Then c.LocalidadeTrabalhoEncEduc = d.LocalidadeTrabalhoEncEdu
            If correcao Then c.CorrigidaPeloInovarAlunos = True
        Next
        Grava()
        Return Ok("Dados gravados com sucesso")
    End Function

    Private Function RecebeLog(pedido As Pedido) As Resposta
        Dim log = Corpo(Of LogCandidaturas)(pedido)
        If log Is Nothing Then Return Invalido("Registo ilegível.")
        If log.CodigoAgrupamento = 0 Then log.CodigoAgrupamento = pedido.CabecalhoInteiro("codigoagrupamento")
        If log.CodigoMunicipio = 0 Then log.CodigoMunicipio = pedido.CabecalhoInteiro("codigomunicipio")
        If String.IsNullOrEmpty(log.AnoLetivo) Then log.AnoLetivo = pedido.Cabecalho("AnoLetivo")
        If String.IsNullOrEmpty(log.LoginInovar) Then log.LoginInovar = pedido.Cabecalho("loginInovar")
        estado.Logs.Add(New LogRecebido With {.Recebido = Date.Now, .Log = log})
        Grava()
        Return Ok("Registo gravado com sucesso")
    End Function

    Private Function GetLogImportacao(pedido As Pedido) As Resposta
        Dim anoCurricular = pedido.ParametroInteiro(0)
        Dim anoLetivo = pedido.Parametro(1).Trim()
        Dim agrupamento = pedido.CabecalhoInteiro("codigoagrupamento")
        Dim ultimo = estado.Logs.Where(Function(r) r.Log IsNot Nothing AndAlso r.Log.CodAnoCurricular = anoCurricular AndAlso
                                           If(r.Log.AnoLetivo, "").Trim() = anoLetivo AndAlso r.Log.CodigoAgrupamento = agrupamento).
                                 OrderByDescending(Function(r) r.Recebido).FirstOrDefault()
        If ultimo Is Nothing Then Return Ok("")
        Return Ok(ultimo.Recebido.ToString("dd-MM-yyyy HH:mm", Globalization.CultureInfo.InvariantCulture))
    End Function

    Private Function UpdateEscalao(pedido As Pedido) As Resposta
        Dim idPortal = pedido.Parametro(0)
        Dim escalao = pedido.ParametroInteiro(1)
        If String.IsNullOrWhiteSpace(idPortal) Then Return Invalido("Falta o número do processo do portal.")
        For Each c In estado.Candidaturas.Where(Function(x) Igual(x.IdMatriculaDoPortal, idPortal))
            c.EscalaoAbonoFamilia = escalao
        Next
        Grava()
        Return Ok(True)
    End Function

    Private Function GetHashes(pedido As Pedido) As Resposta
        Dim ids = Corpo(Of List(Of String))(pedido)
        If ids Is Nothing Then ids = New List(Of String)
        Dim procurados As New HashSet(Of String)(ids.Where(Function(i) Not String.IsNullOrWhiteSpace(i)).Select(Function(i) i.Trim()), StringComparer.OrdinalIgnoreCase)
        Return Ok(estado.Candidaturas.Where(Function(c) Not String.IsNullOrWhiteSpace(c.IdMatriculaDoPortal) AndAlso procurados.Contains(c.IdMatriculaDoPortal.Trim())).
                  Select(Function(c) New HashCandidatura With {
                      .IdMatricula = c.IdMatriculaDoPortal,
                      .Hash = c.CandidaturaHash,
                      .HashLinhas = c.LinhasCandidatura.Select(Function(l) New HashLinha With {.Ordem = l.OrdemPreferencia, .Hash = l.Hash}).ToList()}).ToList())
    End Function

    Private Function DeleteByIdPortal(pedido As Pedido) As Resposta
        Dim idPortal = pedido.Parametro(0)
        If String.IsNullOrWhiteSpace(idPortal) Then Return Invalido("Falta o número do processo do portal.")
        Dim apagadas = estado.Candidaturas.Where(Function(c) Igual(c.IdMatriculaDoPortal, idPortal)).Select(Function(c) c.Id).ToList()
        estado.Candidaturas.RemoveAll(Function(c) apagadas.Contains(c.Id))
        estado.Anexos.RemoveAll(Function(a) apagadas.Contains(a.Id))
        Grava()
        Return Ok(True)
    End Function

    ''' <summary>Deferred entry: the lines for the 1st year (code 5) become pre-school for 6-year-olds (code 4), no longer EhSuperior.</summary>
    Private Function AdiarIngresso(pedido As Pedido) As Resposta
        Dim c = Candidatura(pedido.CabecalhoInteiro("id"))
        If c Is Nothing Then Return NaoEncontrado("Candidatura inexistente.")
        For Each linha In c.LinhasCandidatura.Where(Function(l) l.AnoCurricular = 5)
            linha.AnoCurricular = 4
            linha.EhSuperior = False
        Next
        c.JustificacaoDaExclusao = MensagemAdiamento
        Grava()
        Return Ok(True)
    End Function

    Private Function ApagaContinuacao(pedido As Pedido) As Resposta
        Dim processo = pedido.ParametroInteiro(0)
        Dim anoLetivo = pedido.ParametroInteiro(1)
        Dim anoCurricular = pedido.ParametroInteiro(2)
        Dim agrupamento = pedido.CabecalhoInteiro("codigoagrupamento")
        Dim apagadas = estado.Candidaturas.Where(Function(c) c.AnoLetivo = anoLetivo AndAlso c.Processo = processo AndAlso Not c.ImportadaDoPortal AndAlso
                                                      TemLinha(c, Function(l) l.AnoCurricular = anoCurricular AndAlso l.CodigoAgrupamento = agrupamento)).
                                          Select(Function(c) c.Id).ToList()
        estado.Candidaturas.RemoveAll(Function(c) apagadas.Contains(c.Id))
        estado.Anexos.RemoveAll(Function(a) apagadas.Contains(a.Id))
        Grava()
        Return Ok(True)
    End Function

    ''' <summary>
    ''' Merges a continuation application (header id) into a portal application (header idPortal):
    ''' the portal one takes what the group knows of the pupil (process, previous year's group and
    ''' school, repetition, CEI, class reduction, allowance band, exclusion) and the continuation
    ''' one is removed.
    ''' </summary>
    Private Function FundeComCandidaturaDoPortal(pedido As Pedido) As Resposta
        Dim continuacao = Candidatura(pedido.CabecalhoInteiro("id"))
        Dim portal = Candidatura(pedido.CabecalhoInteiro("idPortal"))
        If continuacao Is Nothing OrElse portal Is Nothing Then Return NaoEncontrado("Candidatura inexistente.")
        If Not portal.ImportadaDoPortal OrElse continuacao.Id = portal.Id Then Return Invalido("A candidatura escolhida não é do portal.")
        portal.Processo = continuacao.Processo
        portal.PkAluno = continuacao.PkAluno
        portal.CodigoAgrupamentoAnoAnterior = continuacao.CodigoAgrupamentoAnoAnterior
        portal.CodigoEscolaAnoAnterior = continuacao.CodigoEscolaAnoAnterior
        portal.Repetente = continuacao.Repetente
        portal.NeeCei = continuacao.NeeCei
        portal.NeeReduzTurma = continuacao.NeeReduzTurma
        portal.EscalaoAbonoFamilia = continuacao.EscalaoAbonoFamilia
        portal.ExcluidaDaSeriacao = continuacao.ExcluidaDaSeriacao
        portal.JustificacaoDaExclusao = continuacao.JustificacaoDaExclusao
        estado.Candidaturas.Remove(continuacao)
        estado.Anexos.RemoveAll(Function(a) a.Id = continuacao.Id)
        Grava()
        Return Ok(True)
    End Function

    ''' <summary>The lines of the sending group in these applications (body: their ids) move to the school of the path.</summary>
    Private Function MudaEscolaDasLinhas(pedido As Pedido) As Resposta
        Dim codigoEscola = pedido.ParametroInteiro(0)
        Dim ids = Corpo(Of List(Of Integer))(pedido)
        If codigoEscola = 0 OrElse ids Is Nothing Then Return Invalido("Falta a escola ou a lista de candidaturas.")
        Dim agrupamento = pedido.CabecalhoInteiro("codigoagrupamento")
        For Each linha In estado.Candidaturas.Where(Function(c) ids.Contains(c.Id)).SelectMany(Function(c) c.LinhasCandidatura).Where(Function(l) l.CodigoAgrupamento = agrupamento)
            linha.CodigoEscola = codigoEscola
            linha.NomeEscola = NomeDaEscola(codigoEscola, {})
        Next
        Grava()
        Return Ok(True)
    End Function

    Private Function SaveRTP(pedido As Pedido) As Resposta
        Dim anexo = Corpo(Of Ficheiro)(pedido)
        If anexo Is Nothing OrElse anexo.Conteudo Is Nothing Then Return Invalido("Anexo ilegível.")
        If Candidatura(anexo.Id) Is Nothing Then Return NaoEncontrado("Candidatura inexistente.")
        Try
            Convert.FromBase64String(anexo.Conteudo)
        Catch ex As FormatException
            Return Invalido("O conteúdo do anexo não está em base64.")
        End Try
        estado.Anexos.RemoveAll(Function(a) a.Id = anexo.Id)
        estado.Anexos.Add(New Ficheiro With {.Id = anexo.Id, .Nome = anexo.Nome, .Conteudo = anexo.Conteudo, .Data = Date.Now})
        Grava()
        Return Ok(True)
    End Function

    Private Function DeleteRTP(pedido As Pedido) As Resposta
        Dim id = pedido.ParametroInteiro(0)
        estado.Anexos.RemoveAll(Function(a) a.Id = id)
        Grava()
        Return Ok(True)
    End Function

    Private Function GetRTP(pedido As Pedido) As Resposta
        Dim id = pedido.ParametroInteiro(0)
        Dim anexo = estado.Anexos.FirstOrDefault(Function(a) a.Id = id)
        If anexo Is Nothing Then Return NaoEncontrado("Sem anexo.")
        Return Ok(New ConteudoFicheiro With {.Nome = anexo.Nome, .Conteudo = anexo.Conteudo})
    End Function

#End Region

#Region "Influence areas and complaints"

    Private Shared Sub ResidenciaEE(linha As CandidaturaLinha, situacao As SITUACAOINFLUENCIA)
        linha.SitInfluenciaMoradaResidenciaEncEduc = situacao
    End Sub

    Private Shared Sub TrabalhoEE(linha As CandidaturaLinha, situacao As SITUACAOINFLUENCIA)
        linha.SitInfluenciaMoradaTrabalhoEncEduc = situacao
    End Sub

    Private Shared Sub ResidenciaAluno(linha As CandidaturaLinha, situacao As SITUACAOINFLUENCIA)
        linha.SitInfluenciaMoradaAluno = situacao
    End Sub

    ''' <summary>
    ''' Sets one situation field on the lines of one school and curricular year of the application
    ''' with that identification number and school year (all from the headers).
    ''' </summary>
    Private Function MarcaSituacao(pedido As Pedido, campo As Action(Of CandidaturaLinha, SITUACAOINFLUENCIA), situacao As SITUACAOINFLUENCIA) As Resposta
        Dim codigoEscola = pedido.CabecalhoInteiro("CodigoEscola")
        Dim numero = pedido.Cabecalho("NumeroDeIdentificacao")
        Dim anoLetivo = pedido.CabecalhoInteiro("AnoLetivo")
        Dim anoCurricular = pedido.CabecalhoInteiro("AnoCurricular")
        Dim linhas = estado.Candidaturas.Where(Function(c) c.AnoLetivo = anoLetivo AndAlso Igual(c.NumeroDeIdentificacao, numero)).
                                        SelectMany(Function(c) c.LinhasCandidatura).
                                        Where(Function(l) l.CodigoEscola = codigoEscola AndAlso l.AnoCurricular = anoCurricular).ToList()
        If linhas.Count = 0 Then Return NaoEncontrado("Linha de candidatura inexistente.")
        For Each linha In linhas
            campo(linha, situacao)
        Next
        Grava()
        Return Ok(True)
    End Function

    Private Function GetReclamacoes(pedido As Pedido) As Resposta
        Dim agrupamento = pedido.ParametroInteiro(0)
        Dim anoLetivo = pedido.ParametroInteiro(1)
        Return Ok(estado.Candidaturas.Where(Function(c) c.AnoLetivo = anoLetivo AndAlso
                                                TemLinha(c, Function(l) l.CodigoAgrupamento = agrupamento AndAlso
                                                             (l.SitInfluenciaMoradaAluno = SITUACAOINFLUENCIA.RECLAMADA OrElse
                                                              l.SitInfluenciaMoradaResidenciaEncEduc = SITUACAOINFLUENCIA.RECLAMADA OrElse
                                                              l.SitInfluenciaMoradaTrabalhoEncEduc = SITUACAOINFLUENCIA.RECLAMADA))).ToList())
    End Function

#End Region

#Region "Comparator"

    ''' <summary>The lines of that school year and curricular year for that group.</summary>
    Private Function LinhasDoGrupo(agrupamento As Integer, anoLetivo As Integer, anoCurricular As Integer) As IEnumerable(Of Tuple(Of CandidaturaCab, CandidaturaLinha))
        Return From c In estado.Candidaturas Where c.AnoLetivo = anoLetivo
               From l In c.LinhasCandidatura Where l.CodigoAgrupamento = agrupamento AndAlso l.AnoCurricular = anoCurricular
               Select Tuple.Create(c, l)
    End Function

    Private Function DaOfertas(pedido As Pedido) As Resposta
        Dim agrupamento = pedido.ParametroInteiro(0)
        Dim anoLetivo = pedido.ParametroInteiro(1)
        Dim anoCurricular = pedido.ParametroInteiro(2)
        Dim ofertas = LinhasDoGrupo(agrupamento, anoLetivo, anoCurricular).
            GroupBy(Function(t) Tuple.Create(t.Item2.CodigoEscola, t.Item2.CodigoCurso)).
            Select(Function(g) New OfertasCentral With {
                .CodigoEscola = g.Key.Item1,
                .NomeEscola = NomeDaEscola(g.Key.Item1, g.Select(Function(t) t.Item2.NomeEscola)),
                .CodigoCurso = g.Key.Item2,
                .NomeCurso = If(g.Select(Function(t) t.Item2.NomeCurso).FirstOrDefault(Function(n) Not String.IsNullOrEmpty(n)), ""),
                .AnoCurricular = anoCurricular}).
            OrderBy(Function(o) o.CodigoEscola).ThenBy(Function(o) o.CodigoCurso).ToList()
        Return Ok(ofertas)
    End Function

    ''' <summary>A school's name: the one the program gave the central for its code, else one its lines carry.</summary>
    Private Function NomeDaEscola(codigo As Integer, nomesNasLinhas As IEnumerable(Of String)) As String
        Dim escola = estado.Escolas.FirstOrDefault(Function(e) e.codigo = codigo)
        If escola IsNot Nothing AndAlso Not String.IsNullOrEmpty(escola.nome) Then Return escola.nome
        Return If(nomesNasLinhas.FirstOrDefault(Function(n) Not String.IsNullOrEmpty(n)), "")
    End Function

    Private Function DaCandidaturas(pedido As Pedido) As Resposta
        Dim escola = pedido.ParametroInteiro(3)
        Dim curso = pedido.ParametroInteiro(4)
        Return Ok(LinhasDoGrupo(pedido.ParametroInteiro(0), pedido.ParametroInteiro(1), pedido.ParametroInteiro(2)).
                  Where(Function(t) t.Item2.CodigoEscola = escola AndAlso t.Item2.CodigoCurso = curso).
                  Select(Function(t) t.Item2).ToList())
    End Function

#End Region

#Region "Schools and placement lists"

    Private Function UpdateSchools(pedido As Pedido) As Resposta
        Dim escolas = Corpo(Of List(Of Escola))(pedido)
        If escolas Is Nothing Then Return Invalido("Lista de escolas ilegível.")
        For Each e In escolas.Where(Function(x) x IsNot Nothing AndAlso x.codigo <> 0)
            Dim existente = estado.Escolas.FirstOrDefault(Function(x) x.codigo = e.codigo)
            If existente Is Nothing Then
                estado.Escolas.Add(New Escola With {.codigo = e.codigo, .nome = e.nome})
            Else
                existente.nome = e.nome
            End If
        Next
        Grava()
        Return Ok(True)
    End Function

    Private Function Publica(pedido As Pedido) As Resposta
        Dim f = Corpo(Of Ficheiro)(pedido)
        If f Is Nothing OrElse f.Conteudo Is Nothing OrElse String.IsNullOrWhiteSpace(f.Nome) Then Return Invalido("Lista ilegível.")
        Try
            Convert.FromBase64String(f.Conteudo)
        Catch ex As FormatException
            Return Invalido("O conteúdo da lista não está em base64.")
        End Try
        If f.CodigoAgrupamento = 0 Then f.CodigoAgrupamento = pedido.CabecalhoInteiro("codigoagrupamento")
        estado.UltimoIdFicheiro += 1
        estado.Listas.Add(New Ficheiro With {.Id = estado.UltimoIdFicheiro, .CodigoAgrupamento = f.CodigoAgrupamento, .AnoLetivo = f.AnoLetivo,
                                              .Nome = f.Nome, .Conteudo = f.Conteudo, .Data = Date.Now})
        Grava()
        Return Ok(estado.UltimoIdFicheiro)
    End Function

    Private Function GetLista(pedido As Pedido) As Resposta
        Dim agrupamento = pedido.ParametroInteiro(0)
        Dim anoLetivo = pedido.ParametroInteiro(1)
        Return Ok(estado.Listas.Where(Function(f) f.CodigoAgrupamento = agrupamento AndAlso f.AnoLetivo = anoLetivo).
                  OrderBy(Function(f) f.Id).
                  Select(Function(f) New ItemLista With {.Id = f.Id, .Nome = f.Nome, .Data = f.Data}).ToList())
    End Function

    Private Function GetFicheiro(pedido As Pedido) As Resposta
        Dim id = pedido.ParametroInteiro(0)
        Dim f = estado.Listas.FirstOrDefault(Function(x) x.Id = id)
        If f Is Nothing Then Return NaoEncontrado("Lista inexistente.")
        Return Ok(New ConteudoFicheiro With {.Nome = f.Nome, .Conteudo = f.Conteudo})
    End Function

#End Region

End Class
