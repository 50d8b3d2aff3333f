Imports System.Configuration
Imports System.Net
Imports System.Runtime.CompilerServices
Imports InovarMais.Core
Imports InovarMais.Core.Shared
Imports MySqlConnector
Imports RestSharp

''' <summary>
''' What the screens share: the session's group and municipality, the municipal central's address,
''' key and configuration (school year, the groups of the municipality, the periods in which it
''' takes new applications and edits), and the process numbers hidden in this session.
''' </summary>
Public Module SharedFunctions

    ''' <summary>The central's configuration, as GET api/configuracao answers it.</summary>
    Public Class ConfiguracaoCentral
        Public Property AnoLetivo As Integer
        Public Property NomeMunicipio As String = ""
        Public Property Agrupamentos As New List(Of Integer)
        Public Property Periodos As New List(Of PeriodoCentral)
    End Class

    ''' <summary>When the central takes new applications (envio) and edits (edição) for one curricular year.</summary>
    Public Class PeriodoCentral
        Public Property AnoCurricular As Integer
        Public Property InicioEnvio As Date
        Public Property FimEnvio As Date
        Public Property InicioEdicao As Date
        Public Property FimEdicao As Date
    End Class

    Private configuracaoLida As ConfiguracaoCentral
    Private ReadOnly processosOcultos As New HashSet(Of String)

    ''' <summary>The first curricular year of each level, from pre-school to secondary: the years applications are made for.</summary>
    Friend ReadOnly niveis As Integer() = {1, 5, 9, 11, 14}

    Public Function GetCodAgrupamento() As Integer
        Return SessionHelper.CodigoAgrupamento
    End Function

    Public Function GetCodMunicipio() As Integer
        Return SessionHelper.CodigoMunicipio
    End Function

    Public Function GetUrlCentral() As String
        Return ConfigurationManager.AppSettings("CentralUrl")
    End Function

    Public Function GetApiKeyCentral() As String
        Return ConfigurationManager.AppSettings("CentralApiKey")
    End Function

    Public Function CentralNaoConfigurada() As Boolean
        Return String.IsNullOrEmpty(GetUrlCentral()) OrElse String.IsNullOrEmpty(GetApiKeyCentral())
    End Function

    ''' <summary>The central's configuration, asked once until ForceRefresh; an empty one while the central cannot answer.</summary>
    Private Function Configuracao() As ConfiguracaoCentral
        If configuracaoLida Is Nothing AndAlso Not CentralNaoConfigurada() Then
            Dim request As New RestRequest("api/configuracao", Method.GET)
            request.AddCentralHeaders()
            configuracaoLida = CentralCandidaturasService.Le(Of ConfiguracaoCentral)(request)
        End If
        Return If(configuracaoLida, New ConfiguracaoCentral)
    End Function

    Public Sub ForceRefresh()
        configuracaoLida = Nothing
        processosOcultos.Clear()
    End Sub

    Public Function GetAnoLetivoCentral() As Integer
        Return Configuracao().AnoLetivo
    End Function

    Public Function GetNomeMunicipio() As String
        Return Configuracao().NomeMunicipio
    End Function

    ''' <summary>The school groups of the central's municipality.</summary>
    Public Function ListaAgrupamentos() As List(Of Integer)
        Return Configuracao().Agrupamentos
    End Function

    Public Function CentralPermiteEnvio(anoCurricular As Integer) As Boolean
        Return Configuracao().Periodos.Any(Function(p) p.AnoCurricular = anoCurricular AndAlso Date.Now >= p.InicioEnvio AndAlso Date.Now <= p.FimEnvio)
    End Function

    Public Function CentralPermiteEdicao(anoCurricular As Integer) As Boolean
        Return Configuracao().Periodos.Any(Function(p) p.AnoCurricular = anoCurricular AndAlso Date.Now >= p.InicioEdicao AndAlso Date.Now <= p.FimEdicao)
    End Function

    ''' <summary>Hides, for this session, the central's process number of the application with this identification.</summary>
    Public Sub OcultarProcessoAoNIF(numeroDeIdentificacao As String)
        processosOcultos.Add(numeroDeIdentificacao)
    End Sub

    Public Function ProcessoOculto(numeroDeIdentificacao As String) As Boolean
        Return processosOcultos.Contains(numeroDeIdentificacao)
    End Function

    <Extension()>
    Public Sub AddCentralHeaders(request As RestRequest)
        request.AddHeader("apikey", GetApiKeyCentral())
        request.AddHeader("codigoagrupamento", GetCodAgrupamento().ToString())
        request.AddHeader("codigomunicipio", GetCodMunicipio().ToString())
    End Sub

    ''' <summary>Sends the request to this path of the central; True when the central accepted it.</summary>
    Public Function ComunicaComCentral(request As RestRequest, caminho As String) As Boolean
        If CentralNaoConfigurada() Then Return False
        request.Resource = caminho
        Return New RestClient(GetUrlCentral()).Execute(request).StatusCode = HttpStatusCode.OK
    End Function

    ''' <summary>
    ''' The level whose pupils apply for this curricular year: the one before its own (the 4th year
    ''' for the 5th, pre-school for the 1st year); 0 for pre-school, which no level precedes.
    ''' </summary>
    Friend Function NivelAnterior(anoCurricular As Integer) As Integer
        Dim indice = Array.FindLastIndex(niveis, Function(n) n <= anoCurricular)
        Return If(indice > 0, niveis(indice - 1), 0)
    End Function

    ''' <summary>
    ''' The valid enrolments (situations 1, 6 and 8) in the central's school year of the pupils of
    ''' the level that applies for this curricular year, with their class.
    ''' </summary>
    Public Function DTAlunosDoNivel(anoCurricular As Integer) As DataTable
        Return SQL.Q(BdItem.Basico,
                     "select m.PK_Matricula, m.FK_Aluno, m.FK_Nivel, t.FK_Escola, t.FK_Ano, t.Designacao " &
                     "from M_Matricula m join M_Turma t on t.PK_Turma = m.FK_Turma " &
                     "where t.AnoLectivo = @ano and m.FK_Nivel = @nivel and m.FK_SituacaoDaMatricula in (1, 6, 8)",
                     New MySqlParameter("@ano", GetAnoLetivoCentral()), New MySqlParameter("@nivel", NivelAnterior(anoCurricular)))
    End Function

End Module
