Imports CentralMatriculas

' The placement lists the central published, listed and downloaded.
Public Class JDocumentosTests

    Private Const Agrupamento As Integer = 172315

    <Fact>
    Public Sub DescarregaAListaEscolhida()
        Sessao(Agrupamento)
        ' Publishes a three-byte file to the endpoint api/ficheiros/Publica through the same
        ' service call used for other payloads. The bytes are sent as Base64 text.
        CentralCandidaturasService.EnviaCandidaturas(Municipio, AnoLetivoCentral, Agrupamento,
            New With {.Nome = "Colocados-315.pdf", .AnoLetivo = AnoLetivoCentral, .Conteudo = Convert.ToBase64String({3, 1, 5})}, "api/ficheiros/Publica", "teste")

        MenuCMTests.NoMenu(Sub(m)
                               Assert.True(m.lblDocs.Visible)
                               NoDialogo(Of JDocumentos)(Sub() ClicaLink(m.lblDocs),
                                   Sub(d)
                                       Assert.Equal("Colocados-315.pdf", d.dgDocumentos.Rows(0).Cells(0).Value)
                                       ' A row must be current before the download button has a
                                       ' file to act on.
                                       d.dgDocumentos.CurrentCell = d.dgDocumentos.Rows(0).Cells(0)
                                       d.btnDescarregar.PerformClick()
                                   End Sub)
                           End Sub, Agrupamento)

        ' The file lands in the folder named by the DownloadsFolder setting. It is deleted
        ' afterwards so the next run starts without it.
        Dim descarregado = IO.Path.Combine(Configuration.ConfigurationManager.AppSettings("DownloadsFolder"), "Colocados-315.pdf")
        Assert.Equal(New Byte() {3, 1, 5}, IO.File.ReadAllBytes(descarregado))
        IO.File.Delete(descarregado)
    End Sub

End Class
