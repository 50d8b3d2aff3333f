Imports InovarSisoDal.CentralCandidaturas
Imports InovarMais.Core.Extensions
Imports EnsinoBasico
Imports RestSharp

''' <summary>
''' Finds the central's portal applications of the pupil of a continuation application (by name or
''' identifier) and merges the continuation application, at the central, into the one the user
''' picks.
''' </summary>
Public Class JPesquisaCandidaturaPortal

    Private cand As CandidaturaCab
    Private aoFundir As Action(Of CandidaturaCab)

    Sub Populate(ByVal candidatura As CandidaturaCab, ByVal callback As Action(Of CandidaturaCab))
        cand = candidatura
        aoFundir = callback
        txtPesquisa.Text = candidatura.NomeAluno
        Pesquisa()
    End Sub

    ''' <summary>The portal applications, for the curricular years of the continuation application, whose name or identifier holds the searched text.</summary>
    Private Sub Pesquisa()
        Dim texto As String = txtPesquisa.Text.StripAccents().Trim().ToUpper()
        dgCandidaturas.Rows.Clear()
        Dim controller As New CandidaturasController
        For Each ano In cand.LinhasCandidatura.Select(Function(x) x.AnoCurricular).Distinct()
            For Each c In controller.getCandidaturas(ano).Where(Function(x) x.ImportadaDoPortal AndAlso x.Id <> cand.Id)
                If c.NomeAluno.StripAccents().ToUpper().Contains(texto) OrElse c.NumeroDeIdentificacao.ToUpper().Contains(texto) Then
                    Dim linha As CandidaturaLinha = c.LinhasCandidatura.OrderBy(Function(l) l.OrdemPreferencia).FirstOrDefault()
                    dgCandidaturas.Rows.Add(c.NomeAluno, c.NumeroDeIdentificacao, c.IdMatriculaDoPortal, If(linha Is Nothing, "", linha.NomeEscola))
                    dgCandidaturas.LastRow.Tag = c
                End If
            Next
        Next
    End Sub

    Private Sub btnPesquisar_Click(sender As Object, e As EventArgs) Handles btnPesquisar.Click
        Pesquisa()
    End Sub

    Private Sub btnFundir_Click(sender As Object, e As EventArgs) Handles btnFundir.Click
        If dgCandidaturas.CurrentRow Is Nothing Then Exit Sub
        Dim portal As CandidaturaCab = CType(dgCandidaturas.CurrentRow.Tag, CandidaturaCab)
        Dim objRQ As New RestRequest(Method.GET)
        objRQ.AddCentralHeaders()
        objRQ.AddHeader("id", cand.Id.ToString())
        objRQ.AddHeader("idPortal", portal.Id.ToString())
        If SharedFunctions.ComunicaComCentral(objRQ, "api/candidaturas/FundeComCandidaturaDoPortal") Then
            Me.Close()
            aoFundir(New CandidaturasController().getCandidaturaByID(portal.Id))
        Else
            MyMsg.W("Não foi possível comunicar com a central do município")
        End If
    End Sub
End Class
