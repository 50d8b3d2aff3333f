Imports Gizmox.WebGUI.Forms
Imports InovarSisoDal.CentralCandidaturas

''' <summary>
''' Imports the applications of the portal's spreadsheet (.xlsx) for one curricular year and sends
''' them to the central; the result is shown and CandidaturasImportadas raised.
''' </summary>
Public Class frmImportarCandidaturasPortalEscolas

    Public Event CandidaturasImportadas()

    ' Set by the caller after New: read when the form loads or imports.
    Public Property AnoCurricular As Integer
    Public Property AnoCurricularDescricao As String
    Public Property candidaturasNoSistema As List(Of CandidaturaCab)

    Private Sub frmImportarCandidaturasPortalEscolas_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        lblAnoCurricular.Text = "Ano curricular: " & AnoCurricularDescricao
    End Sub

    Private Sub btnEscolherFicheiro_Click(sender As Object, e As EventArgs) Handles btnEscolherFicheiro.Click
        OpenFileDialog1.ShowDialog()
    End Sub

    Private Sub OpenFileDialog1_FileOk(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles OpenFileDialog1.FileOk
        Dim gerador As New GeradorCandidaturasController(SharedFunctions.GetAnoLetivoCentral(), SharedFunctions.GetCodMunicipio(), SharedFunctions.GetCodAgrupamento(),
                                                         AnoCurricular, SessionHelper.Username, candidaturasNoSistema)
        txtResultado.Text = gerador.ProcessarEEnviarCandidaturasXLSX(ProgrBar1, OpenFileDialog1.Files(0).FileName)
        RaiseEvent CandidaturasImportadas()
    End Sub

End Class
