Imports CentralMatriculas
Imports InovarSisoDal.CentralCandidaturas

''' <summary>
''' The tests' session with the central's stand-in that scripts/test.sh starts: the group and
''' municipality of the session, and applications sent as the program sends them.
''' </summary>
Public Module Central

    Public Const Municipio As Integer = 1105
    ''' <summary>The central's school year (stubs/Central/central.json).</summary>
    Public Const AnoLetivoCentral As Integer = 2019

    ''' <summary>A session of this group, with the database emptied.</summary>
    Public Sub Sessao(agrupamento As Integer)
        Prepara()
        SessionHelper.CodigoAgrupamento = agrupamento
        SessionHelper.CodigoMunicipio = Municipio
        SessionHelper.Username = "teste"
        SharedFunctions.ForceRefresh()
    End Sub

    Public Function Candidatura(numero As String, nome As String, ParamArray linhas As CandidaturaLinha()) As CandidaturaCab
        Dim cab As New CandidaturaCab With {.NumeroDeIdentificacao = numero, .NomeAluno = nome, .CodigoMunicipio = Municipio, .DataNascimento = New Date(2014, 3, 2)}
        cab.LinhasCandidatura.AddRange(linhas)
        Return cab
    End Function

    Public Function Linha(agrupamento As Integer, escola As Integer, anoCurricular As Integer, Optional ordem As Integer = 1) As CandidaturaLinha
        Return New CandidaturaLinha With {.CodigoAgrupamento = agrupamento, .CodigoEscola = escola, .AnoCurricular = anoCurricular, .OrdemPreferencia = ordem, .CodigoMunicipio = Municipio}
    End Function

    ''' <summary>A line of the 1st year (code 5) for the course 7, "Ensino Básico".</summary>
    Public Function LinhaDe(agrupamento As Integer, escola As Integer, ordem As Integer) As CandidaturaLinha
        Dim l = Linha(agrupamento, escola, 5, ordem)
        l.CodigoCurso = 7
        l.NomeCurso = "Ensino Básico"
        Return l
    End Function

    ''' <summary>Sends the applications as the program sends them; the central's answer for each.</summary>
    Public Function Envia(ParamArray candidaturas As CandidaturaCab()) As Dictionary(Of String, String)
        Return CentralCandidaturasService.EnviaCandidaturasV2(Municipio, SessionHelper.CodigoAgrupamento, candidaturas.ToList(), AnoLetivoCentral, "teste", Nothing)
    End Function

End Module
