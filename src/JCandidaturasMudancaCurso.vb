Imports InovarMais.Core.Extensions
Imports InovarSisoDal.CentralCandidaturas
Imports EnsinoBasico

''' <summary>
''' Loads a pupil by process number, refuses one already listed, then assigns a course, options and
''' school and sends them through the controller.
''' </summary>
Public Class JCandidaturasMudancaCurso

    ''' <summary>
    ''' Keeps the loaded Candidatura between loading and sending.
    ''' </summary>
    Private controller As New CandidaturasMudancaCursoController
    ''' <summary>Identification numbers that already have an application in the list.</summary>
    Private identificacoes As List(Of String)

    Sub PopulateForm(lista As List(Of String))
        ' Must run before loading a pupil, because the duplicate check reads this list.
        identificacoes = lista
        ' The secondary courses (curricular year 14, the 10th year) and the group's schools.
        cmbCurso.SetDataSource(Listas.CursosPorAno(14), "Item1", "Item2")
        cmbEscola.SetDataSource(controller.EscolasAgrupamento(), "CodigoEscolaMISI", "NomeEscola")
    End Sub

    Private Sub btnCarregar_Click(sender As Object, e As EventArgs) Handles btnCarregar.Click
        ' Send stays disabled until a pupil loads and is not already listed. This way btnEnviar
        ' only acts on a checked, loaded application.
        btnEnviar.Enabled = False
        lblAluno.Text = ""
        Dim resultado = controller.LoadProcesso(CInteger(txtProcesso.Text), SessionHelper.AnoLetivo, GetCodMunicipio(), SessionHelper.Username)
        If Not resultado.Sucesso Then
            MyMsg.W(resultado.Mensagem)
            Return
        End If
        If identificacoes.Contains(controller.Candidatura.NumeroDeIdentificacao) Then
            MyMsg.W("O aluno já tem uma candidatura na lista.")
            Return
        End If
        lblAluno.Text = controller.Candidatura.NomeAluno
        btnEnviar.Enabled = True
    End Sub

    Private Sub btnEnviar_Click(sender As Object, e As EventArgs) Handles btnEnviar.Click
        ' The options are written one after another, separated by commas.
        Dim disciplinas = txtDisciplinas.Text.Split(","c).Select(Function(d) d.Trim()).Where(Function(d) d <> "").ToList()
        ' The raw combo values go to the controller, and its message is shown whatever the
        ' outcome.
        Dim resultado = controller.AtribuirCursoEEnviar(cmbCurso.SelectedValue, cmbCurso.Text, disciplinas, cmbEscola.SelectedValue)
        MyMsg.W(resultado.Mensagem)
    End Sub

End Class
