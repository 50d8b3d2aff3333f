Imports Gizmox.WebGUI.Forms
Imports InovarMais.Core.Shared

Public Class JDocumentos

    Private controller As FicheirosCandidaturaController

    ''' <summary>Lists the placement lists the central published, one row each.</summary>
    Public Sub Populate(controllerFicheiros As FicheirosCandidaturaController)
        controller = controllerFicheiros
        dgDocumentos.Rows.Clear()
        For Each d In controller.Documentos
            dgDocumentos.Rows.Add(d.Nome, d.Data)
        Next
    End Sub

    ''' <summary>Downloads the list of the selected row.</summary>
    Private Sub btnDescarregar_Click(sender As Object, e As EventArgs) Handles btnDescarregar.Click
        If dgDocumentos.CurrentRow Is Nothing Then Exit Sub
        Dim ficheiro = controller.GetDocumento(controller.Documentos(dgDocumentos.CurrentRow.Index).Id)
        SendFile(ficheiro.Item2, ficheiro.Item1, DownloadContentType.Attachment)
    End Sub

End Class
