Imports InovarSisoDal.CentralCandidaturas
Imports EnsinoBasico
Imports System.Net

''' <summary>
''' Bulk school change: the lines of the group in the applications the user ticks move, at the
''' central, to the school of the group the user picks; then the caller refreshes.
''' </summary>
Public Class JMudancaDeEscolaEmMass

    ''' <summary>
    ''' The caller's refresh, run after a successful change.
    ''' </summary>
    Private aoMudar As Action

    Sub Populate(ByVal candidaturas As List(Of CandidaturaCab), ByVal callback As Action)
        aoMudar = callback
        ' Rows are in pupil-name order. Each row shows the group's line with the lowest preference
        ' order, or an empty school when the group has no line.
        For Each c In candidaturas.OrderBy(Function(x) x.NomeAluno)
            Dim linha As CandidaturaLinha = c.LinhasCandidatura.Where(Function(l) l.CodigoAgrupamento = SharedFunctions.GetCodAgrupamento()).OrderBy(Function(l) l.OrdemPreferencia).FirstOrDefault()
            dgCandidaturas.Rows.Add(False, c.NomeAluno, c.NumeroDeIdentificacao, If(linha Is Nothing, "", linha.NomeEscola))
            ' The row keeps its application so the click can read its Id.
            dgCandidaturas.LastRow.Tag = c
        Next
        cmbEscola.SetDataSource(CentralCandidaturasService.DaEscolaAgrupamento(SharedFunctions.GetCodAgrupamento()), "Cod_Escola", "Nome")
        ' Index 0 is the "<Escola>" entry with code 0, so nothing real is preselected.
        cmbEscola.SelectedIndex = 0
    End Sub

    Private Sub btnMudar_Click(sender As Object, e As EventArgs) Handles btnMudar.Click
        ' Ids of the ticked rows only.
        Dim ids As List(Of Integer) = (From r As DataGridViewRow In dgCandidaturas.Rows Where CBool(r.Cells(dgcEscolher.Index).Value) Select CType(r.Tag, CandidaturaCab).Id).ToList()
        ' Index 0 is the placeholder, so both a real school and at least one application are
        ' required.
        If cmbEscola.SelectedIndex = 0 OrElse Not ids.Any Then
            MyMsg.W("Tem de escolher as candidaturas e a escola.")
            Exit Sub
        End If
        ' The ids go as the JSON body and the chosen school's code is in the path. Only HTTP 200
        ' closes the form and then refreshes the caller.
        Dim response = CentralCandidaturasService.EnviaCandidaturas(SharedFunctions.GetCodMunicipio(), SharedFunctions.GetAnoLetivoCentral(), SharedFunctions.GetCodAgrupamento(), ids, "api/candidaturas/MudaEscolaDasLinhas/" & cmbEscola.SelectedValue.ToString(), SessionHelper.Username)
        If response.Status = HttpStatusCode.OK Then
            Me.Close()
            aoMudar()
        Else
            MyMsg.W("Não foi possível comunicar com a central do município")
        End If
    End Sub
End Class
