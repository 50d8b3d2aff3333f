Imports System.Net
Imports InovarDal
Imports InovarDal.DALMISI
Imports InovarMais.Core
Imports InovarMais.Core.Shared
Imports InovarSisoDal.CentralCandidaturas
Imports MySqlConnector
Imports RestSharp
Imports TaskBar

''' <summary>
''' The requests that send applications and their data to the municipal central, and the lists of
''' years, origins, groups and schools that the application screens offer.
''' </summary>
Public Class CentralCandidaturasService

    ''' <summary>A school named in the portal's spreadsheet, as the central keeps its name.</summary>
    Public Class School
        Public Property codigo As Integer
        Public Property nome As String
    End Class

    ''' <summary>The hashes the central keeps of an application imported from the portal, and of each of its lines.</summary>
    Public Class HashCandidatura
        Public Property IdMatricula As String
        Public Property Hash As String
        Public Property HashLinhas As New List(Of HashLinha)
    End Class

    Public Class HashLinha
        Public Property Ordem As Integer
        Public Property Hash As String
    End Class

    ''' <summary>The central's answer to a request: its HTTP status and its text.</summary>
    Public Class Resposta
        Public Property Status As HttpStatusCode
        Public Property Conteudo As String
    End Class

    Private Class Anexo
        Public Property Id As Integer
        Public Property Nome As String
        Public Property Conteudo As String
    End Class

    ''' <summary>A request to the central with its headers, for this group and municipality.</summary>
    Private Shared Function Pedido(caminho As String, metodo As Method, codigoMunicipio As Integer, codigoAgrupamento As Integer, Optional corpo As Object = Nothing) As RestRequest
        Dim request As New RestRequest(caminho, metodo)
        request.AddHeader("apikey", SharedFunctions.GetApiKeyCentral())
        request.AddHeader("codigoagrupamento", codigoAgrupamento.ToString())
        request.AddHeader("codigomunicipio", codigoMunicipio.ToString())
        If corpo IsNot Nothing Then request.AddJsonBody(corpo)
        Return request
    End Function

    Private Shared Function Executa(request As RestRequest) As IRestResponse
        Return New RestClient(SharedFunctions.GetUrlCentral()).Execute(request)
    End Function

    ''' <summary>The central's answer read as T; Nothing when the request failed or the answer is not a T.</summary>
    Friend Shared Function Le(Of T As New)(request As RestRequest) As T
        Return New RestClient(SharedFunctions.GetUrlCentral()).Execute(Of T)(request).Data
    End Function

    ''' <summary>The text of a JSON string answer, without its quotes.</summary>
    Private Shared Function Texto(response As IRestResponse) As String
        If response.ResponseStatus <> ResponseStatus.Completed Then Return response.ErrorMessage
        Return response.Content.Trim(""""c)
    End Function

    ''' <summary>Sends dados as JSON to the central's path, for this group and municipality, by this user.</summary>
    Public Shared Function EnviaCandidaturas(Of T)(codigoMunicipio As Integer, anoLetivo As Integer, codigoAgrupamento As Integer, dados As T, caminho As String, utilizador As String) As Resposta
        Dim request = Pedido(caminho, Method.POST, codigoMunicipio, codigoAgrupamento, dados)
        request.AddHeader("AnoLetivo", anoLetivo.ToString())
        request.AddHeader("loginInovar", utilizador)
        Dim response = Executa(request)
        Return New Resposta With {.Status = response.StatusCode, .Conteudo = Texto(response)}
    End Function

    ''' <summary>
    ''' Sends each application to the central, in the group's name; the central's answer for each,
    ''' under the application's identification and pupil's name.
    ''' </summary>
    Public Shared Function EnviaCandidaturasV2(codigoMunicipio As Integer, codigoAgrupamento As Integer, candidaturas As List(Of CandidaturaCab), anoLetivo As Integer, utilizador As String, pbar As ProgrBar) As Dictionary(Of String, String)
        Dim respostas As New Dictionary(Of String, String)
        pbar?.SetMinMaxProgressBar(0, candidaturas.Count)
        For Each candidatura In candidaturas
            respostas(candidatura.NumeroDeIdentificacao & " " & candidatura.NomeAluno) =
                EnviaCandidaturas(codigoMunicipio, anoLetivo, codigoAgrupamento, candidatura, "api/candidaturas/RecebeCandidatura", utilizador).Conteudo
            pbar?.ReportProgress(respostas.Count, "", "A enviar candidaturas à central...")
        Next
        Return respostas
    End Function

    Public Shared Sub EnviaAdiarIngresso(id As Integer)
        Dim request As New RestRequest(Method.GET)
        request.AddCentralHeaders()
        request.AddHeader("id", id.ToString())
        SharedFunctions.ComunicaComCentral(request, "api/candidaturas/AdiarIngresso")
    End Sub

    ''' <summary>The ministry's records of these public schools.</summary>
    Public Shared Function DaEscolas(codigos As List(Of Integer)) As List(Of Escolas_Misi)
        Return DALMISI.DB.Select().From(Escolas_Misi.Schema).Where(Escolas_Misi.Columns.Cod_Escola).In(codigos).ExecuteAsCollection(Of Escolas_MisiCollection)().ToList()
    End Function

    ''' <summary>Gives the central the names of the schools that the portal's spreadsheet names.</summary>
    Public Shared Sub UpdateSchools(escolas As List(Of School))
        Executa(Pedido("api/escolas/UpdateSchools", Method.POST, SharedFunctions.GetCodMunicipio(), SharedFunctions.GetCodAgrupamento(), escolas))
    End Sub

    ''' <summary>The hashes the central keeps of the applications imported with these portal process numbers.</summary>
    Public Shared Function GetHashes(idsMatricula As List(Of String)) As List(Of HashCandidatura)
        Dim request = Pedido("api/candidaturas/GetHashes", Method.POST, SharedFunctions.GetCodMunicipio(), SharedFunctions.GetCodAgrupamento(), idsMatricula)
        Return If(Le(Of List(Of HashCandidatura))(request), New List(Of HashCandidatura))
    End Function

    Public Shared Sub DeleteByIdPortal(idMatricula As String)
        Executa(Pedido("api/candidaturas/DeleteByIdPortal/" & Uri.EscapeDataString(idMatricula), Method.GET, SharedFunctions.GetCodMunicipio(), SharedFunctions.GetCodAgrupamento()))
    End Sub

    ''' <summary>The group's own applications (not imported from the portal) of these curricular years in that school year, to be sent again as continuations.</summary>
    Public Shared Function PreparaEEnviaCandidaturasManuaisParaEnvio(codigoMunicipio As Integer, anoLetivo As Integer, codigoAgrupamento As Integer, anos As List(Of Integer)) As List(Of CandidaturaCab)
        Dim candidaturas As New List(Of CandidaturaCab)
        For Each ano In anos
            Dim request = Pedido($"api/candidaturas/GetForAnoLetivo/{codigoAgrupamento}/{anoLetivo}/{ano}", Method.GET, codigoMunicipio, codigoAgrupamento)
            Dim recebidas = Le(Of List(Of CandidaturaCab))(request)
            If recebidas IsNot Nothing Then candidaturas.AddRange(recebidas.Where(Function(c) Not c.ImportadaDoPortal))
        Next
        Return candidaturas
    End Function

    ''' <summary>The process numbers of the pupils who passed, in that school year, the level that applies for these curricular years.</summary>
    Public Shared Function daNumerosProcessoDeAlunosQueTransitaram(anoLetivo As Integer, anos As List(Of Integer)) As List(Of Integer)
        Dim niveis = anos.Select(Function(a) SharedFunctions.NivelAnterior(a)).Distinct().ToList()
        Dim parametros = niveis.Select(Function(n, i) New MySqlParameter("@n" & i, n)).ToList()
        parametros.Add(New MySqlParameter("@ano", anoLetivo))
        Dim dt = SQL.Q(BdItem.Basico,
                       "select distinct i.NumeroProcesso from M_Matricula m join M_Turma t on t.PK_Turma = m.FK_Turma " &
                       "join I_IdentAluno i on i.PK_IdentAluno = m.FK_Aluno " &
                       $"where t.AnoLectivo = @ano and m.FK_Nivel in ({String.Join(", ", parametros.Take(niveis.Count).Select(Function(p) p.ParameterName))}) " &
                       "and upper(m.TransitaExtenso) in ('TRANSITA', 'APROVADO', 'PROGRIDE')", parametros.ToArray())
        Return dt.Rows.Cast(Of DataRow).Select(Function(r) CInt(r(0))).ToList()
    End Function

    Public Shared Sub ApagaCandidaturaDeContinuacao(processo As Integer, anoLetivo As Integer, codigoAgrupamento As Integer, codigoMunicipio As Integer, anoCurricular As Integer, utilizador As String)
        Dim request = Pedido($"api/candidaturas/ApagaContinuacao/{processo}/{anoLetivo}/{anoCurricular}", Method.GET, codigoMunicipio, codigoAgrupamento)
        request.AddHeader("loginInovar", utilizador)
        Executa(request)
    End Sub

    ''' <summary>Sends the application's attachment (the RTP/CEI document) to the central's path.</summary>
    Public Shared Sub EnviaAnexoRTP(id As Integer, conteudo As Byte(), nome As String, caminho As String)
        Executa(Pedido(caminho, Method.POST, SharedFunctions.GetCodMunicipio(), SharedFunctions.GetCodAgrupamento(), New Anexo With {.Id = id, .Nome = nome, .Conteudo = Convert.ToBase64String(conteudo)}))
    End Sub

    Public Shared Sub DeleteAnexoRTP(caminho As String)
        Executa(Pedido(caminho, Method.GET, SharedFunctions.GetCodMunicipio(), SharedFunctions.GetCodAgrupamento()))
    End Sub

    ''' <summary>The file at the central's path, as (name, contents); Nothing when there is none.</summary>
    Public Shared Function GetFile(caminho As String) As Tuple(Of String, Byte())
        Dim request = Pedido(caminho, Method.GET, SharedFunctions.GetCodMunicipio(), SharedFunctions.GetCodAgrupamento())
        Dim anexo = Le(Of Anexo)(request)
        If anexo Is Nothing OrElse anexo.Conteudo Is Nothing Then Return Nothing
        Return Tuple.Create(anexo.Nome, Convert.FromBase64String(anexo.Conteudo))
    End Function

    ''' <summary>Every curricular year as (code, name).</summary>
    Public Shared Function AnosCurriculares() As List(Of Tuple(Of Integer, String))
        Return Listas.AnosCurricularesV2()
    End Function

    ''' <summary>The curricular years applications are made for, after an entry for none (code 0).</summary>
    Public Shared Function AnosCurricularesV2() As List(Of Tuple(Of Integer, String))
        Dim anos = New List(Of Tuple(Of Integer, String)) From {Tuple.Create(0, "<Ano curricular>")}
        anos.AddRange(Listas.AnosCurricularesV2().Where(Function(a) SharedFunctions.niveis.Contains(a.Item1)))
        Return anos
    End Function

    ''' <summary>Where the pupil comes from, as (code, name).</summary>
    Public Shared Function Proveniencia() As List(Of Tuple(Of Integer, String))
        Return New List(Of Tuple(Of Integer, String)) From {
            Tuple.Create(1, "Escola privada ou IPSS"),
            Tuple.Create(2, "Escola pública de outro concelho"),
            Tuple.Create(3, "Escola pública do concelho")}
    End Function

    ''' <summary>The origin of a pupil of this group: a public school of this municipality or of another one.</summary>
    Public Shared Function DaCodigoProveniencia(codigoMunicipio As Integer, codigoAgrupamento As Integer) As Integer
        Return If(Listas.DevolveCodigoMunicipioDoAgrupamento(codigoAgrupamento) = codigoMunicipio, 3, 2)
    End Function

    ''' <summary>
    ''' The groups of this municipality, after an entry for none, then one for private schools and
    ''' IPSS (code 999999) and one for another municipality (key -1).
    ''' </summary>
    Public Shared Function DaAgrupamentosConcelho(codigoMunicipio As Integer) As List(Of Agrupamentos_Misi)
        Dim agrupamentos As New List(Of Agrupamentos_Misi) From {New Agrupamentos_Misi With {.Nome_Agrupamento = "<Agrupamento>"}}
        agrupamentos.AddRange(DALMISI.DB.Select().From(Agrupamentos_Misi.Schema).Where("Concelho").IsEqualTo(codigoMunicipio.ToString("0000")).ExecuteAsCollection(Of Agrupamentos_MisiCollection)())
        agrupamentos.Add(New Agrupamentos_Misi With {.Cod_Agrupamento = 999999, .Nome_Agrupamento = "Escola privada ou IPSS"})
        agrupamentos.Add(New Agrupamentos_Misi With {.Pk_AgrupamentoMISI = -1, .Nome_Agrupamento = "Escola de outro concelho"})
        Return agrupamentos
    End Function

    ''' <summary>
    ''' The schools of this group after an entry for none (code 0); for the private schools and IPSS
    ''' (group 999999), the private schools.
    ''' </summary>
    Public Shared Function DaEscolaAgrupamento(codigoAgrupamento As Integer) As List(Of Escolas_Misi)
        Dim escolas As New List(Of Escolas_Misi) From {New Escolas_Misi With {.Nome = "<Escola>"}}
        If codigoAgrupamento = 999999 Then
            escolas.AddRange(DALMISI.DB.Select().From(EscolasPrivado_Misi.Schema).ExecuteAsCollection(Of EscolasPrivado_MisiCollection)().
                             Select(Function(p) New Escolas_Misi With {.Cod_Escola = Extensions.CInteger(p.Codigo), .Nome = p.Designacao}))
        Else
            escolas.AddRange(DALMISI.DB.Select().From(Escolas_Misi.Schema).Where(Escolas_Misi.Columns.Agrup_Id).IsEqualTo(codigoAgrupamento).ExecuteAsCollection(Of Escolas_MisiCollection)())
        End If
        Return escolas
    End Function

End Class
