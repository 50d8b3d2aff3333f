Imports RestSharp

''' <summary>
''' The placement lists that the central publishes for this group in its school year, and the
''' contents of each.
''' </summary>
Public Class FicheirosCandidaturaController

    ''' <summary>One list as the central names it.</summary>
    Public Class Documento
        Public Property Id As Integer
        Public Property Nome As String
        Public Property Data As Date
    End Class

    Public ReadOnly Property Documentos As List(Of Documento)

    Public Sub New()
        Dim request As New RestRequest($"api/ficheiros/GetLista/{SharedFunctions.GetCodAgrupamento()}/{SharedFunctions.GetAnoLetivoCentral()}", Method.GET)
        request.AddCentralHeaders()
        Documentos = If(CentralCandidaturasService.Le(Of List(Of Documento))(request), New List(Of Documento))
    End Sub

    Public ReadOnly Property TemDocumentosDisponiveis As Boolean
        Get
            Return Documentos.Any()
        End Get
    End Property

    ''' <summary>The list's name and contents; Nothing when the central has it no more.</summary>
    Public Function GetDocumento(id As Integer) As Tuple(Of String, Byte())
        Return CentralCandidaturasService.GetFile("api/ficheiros/GetFicheiro/" & id)
    End Function

End Class
