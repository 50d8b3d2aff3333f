Imports Gizmox.WebGUI.Forms
Imports InovarSisoDal.CentralCandidaturas

''' <summary>
''' Creates the continuation applications of one curricular year in the central's school year: the
''' group's own applications of the year before are sent again for this year, except those of
''' pupils who passed that year's level, who move on without applying.
''' </summary>
Public Class JGerarCandidaturasRepetentes

    Private idAno As Integer

    Public Sub Populate(idAno As Integer)
        Me.idAno = idAno
        lblAnoCurricular.Text = "Ano curricular: " & CentralCandidaturasService.AnosCurriculares().First(Function(a) a.Item1 = idAno).Item2
    End Sub

    Private Sub btnGerar_Click(sender As Object, e As EventArgs) Handles btnGerar.Click
        Dim anoLetivo = SharedFunctions.GetAnoLetivoCentral()
        ' As GeradorCandidaturasController does: pre-school (1) takes every pre-school year.
        Dim anos As New List(Of Integer)
        If idAno = 1 Then anos.AddRange({1, 2, 3, 4}) Else anos.Add(idAno)

        Dim transitaram = CentralCandidaturasService.daNumerosProcessoDeAlunosQueTransitaram(anoLetivo - 1, anos)
        Dim candidaturas = CentralCandidaturasService.PreparaEEnviaCandidaturasManuaisParaEnvio(SharedFunctions.GetCodMunicipio(), anoLetivo - 1, SharedFunctions.GetCodAgrupamento(), anos)
        candidaturas.RemoveAll(Function(c) transitaram.Contains(c.Processo))
        For Each c In candidaturas
            c.Id = 0
            c.AnoLetivo = anoLetivo
            c.LinhasCandidatura.ForEach(Sub(l) l.AnoLetivo = anoLetivo)
        Next

        Dim respostas = CentralCandidaturasService.EnviaCandidaturasV2(SharedFunctions.GetCodMunicipio(), SharedFunctions.GetCodAgrupamento(), candidaturas, anoLetivo, SessionHelper.Username, ProgrBar1)
        lblResultado.Text = "Candidaturas de continuação enviadas: " & respostas.Values.Where(Function(r) r.ToLower.Contains("sucesso")).Count()
    End Sub

End Class
