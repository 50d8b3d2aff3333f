Imports Gizmox.WebGUI.Forms

''' <summary>
''' The options of the list of candidates: which applications it takes (from the portal, of
''' continuation, first option only, without the late ones) and whether it shows the late column.
''' </summary>
Public Class JOpcoesListagemCandidatos

    Private imprime As Action(Of Boolean, Boolean, Boolean, Boolean, Boolean)

    ''' <summary>imprime gets (doPortal, deContinuacao, de1Opcao, excluirTardia, incluirColunaTardia).</summary>
    Public Sub Populate(imprime As Action(Of Boolean, Boolean, Boolean, Boolean, Boolean))
        Me.imprime = imprime
    End Sub

    Private Sub btnImprimir_Click(sender As Object, e As EventArgs) Handles btnImprimir.Click
        Me.Close()
        imprime(ckbPortal.Checked, ckbContinuacao.Checked, ckb1Opcao.Checked, ckbExcluirTardias.Checked, ckbColunaTardia.Checked)
    End Sub
End Class
