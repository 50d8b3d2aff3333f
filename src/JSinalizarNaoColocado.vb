Imports InovarSisoDal.CentralCandidaturas

''' <summary>
''' Signals at the central that a preference line of another group is not placed, and gives the
''' line back to whoever opened the form.
''' </summary>
Public Class JSinalizarNaoColocado

    Private linha As CandidaturaLinha
    Private callback As Action(Of CandidaturaLinha)

    Public Sub Populate(callback As Action(Of CandidaturaLinha), linha As CandidaturaLinha)
        Me.callback = callback
        Me.linha = linha
        lblLinha.Text = linha.OrdemPreferencia & " - " & linha.NomeEscola & " / " & linha.NomeCurso
    End Sub

    Private Sub btnSinalizar_Click(sender As Object, e As EventArgs) Handles btnSinalizar.Click
        If New CandidaturasController().MarcaColocacao(linha.Id, False) Then
            linha.Colocada = False
            callback(linha)
            Close()
        Else
            EnsinoBasico.MyMsg.W("Não foi possível comunicar com a central do município")
        End If
    End Sub

End Class
