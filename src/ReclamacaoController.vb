Imports InovarSisoDal.CentralCandidaturas
Imports RestSharp

''' <summary>
''' The complaints ("reclamações") about the influence areas of this group's lines in the central's
''' school year, as the central keeps them.
''' </summary>
Public Class ReclamacaoController

    ''' <summary>The applications with a complained line of this group; Nothing when the central does not answer.</summary>
    Public Property Reclamacoes As List(Of CandidaturaCab)

    Public Sub New()
        Dim request As New RestRequest($"api/reclamacao/GetReclamacoes/{SharedFunctions.GetCodAgrupamento()}/{SharedFunctions.GetAnoLetivoCentral()}", Method.GET)
        request.AddCentralHeaders()
        Reclamacoes = CentralCandidaturasService.Le(Of List(Of CandidaturaCab))(request)
    End Sub

End Class
