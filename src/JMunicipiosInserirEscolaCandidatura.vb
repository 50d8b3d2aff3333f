Imports System.Net
Imports InovarMais.Core.Extensions
Imports InovarSisoDal.CentralCandidaturas

''' <summary>
''' One preference line of the group: its school, course, options, siblings, IPSS and influence
''' areas. When PodeEditar, the user changes what the line carries (the school and order of a
''' portal import stay), the line goes to the central and AtualizaDados gives it back.
''' </summary>
Public Class JMunicipiosInserirEscolaCandidatura

    Public Event AtualizaDados(linha As CandidaturaLinha)

    Public PodeEditar As Boolean = False
    Public ImportadaDoPortal As Boolean = False
    ''' <summary>The application's other lines of vocational courses.</summary>
    Public outrasOpcoesProfissionais As New List(Of CandidaturaLinha)

    Private linha As CandidaturaLinha
    Private candidatura As CandidaturaCab

    Public Sub PopulateForm(linha As CandidaturaLinha, candidatura As CandidaturaCab)
        Me.linha = linha
        Me.candidatura = candidatura

        txtOrdem.Text = linha.OrdemPreferencia.ToString()
        cmbEscola.ValueMember = "Cod_Escola"
        cmbEscola.DisplayMember = "Nome"
        cmbEscola.DataSource = CentralCandidaturasService.DaEscolaAgrupamento(linha.CodigoAgrupamento)
        cmbEscola.SelectedValue = linha.CodigoEscola
        cmbCurso.ValueMember = "Item1"
        cmbCurso.DisplayMember = "Item2"
        cmbCurso.DataSource = Listas.CursosPorAno(linha.AnoCurricular)
        cmbCurso.SelectedValue = linha.CodigoCurso
        txtOpcoes.Text = linha.Disciplinas
        ckbIrmaos.Checked = linha.TemIrmaosNaEscola
        txtIrmaos.Text = linha.NomesIrmaos
        ckbIPSS.Checked = linha.FrequentouIpssDaArea
        ckbREE.Checked = linha.SitInfluenciaMoradaResidenciaEncEduc = SITUACAOINFLUENCIA.INFLUENTE
        ckbEEE.Checked = linha.SitInfluenciaMoradaTrabalhoEncEduc = SITUACAOINFLUENCIA.INFLUENTE
        ckbRA.Checked = linha.SitInfluenciaMoradaAluno = SITUACAOINFLUENCIA.INFLUENTE
        If outrasOpcoesProfissionais.Any Then lblOutrasOpcoes.Text = "Outras opções de cursos profissionais: " & String.Join(", ", outrasOpcoesProfissionais.Select(Function(x) x.OrdemPreferencia))

        txtOrdem.Enabled = PodeEditar AndAlso Not ImportadaDoPortal
        cmbEscola.Enabled = PodeEditar AndAlso Not ImportadaDoPortal
        cmbCurso.Enabled = PodeEditar
        txtOpcoes.Enabled = PodeEditar
        ckbIrmaos.Enabled = PodeEditar
        txtIrmaos.Enabled = PodeEditar
        ckbIPSS.Enabled = PodeEditar
        btnGuardar.Enabled = PodeEditar
    End Sub

    Private Sub btnGuardar_Click(sender As Object, e As EventArgs) Handles btnGuardar.Click
        Dim nova = linha.DeepClone()
        ' Index 0 of the schools is no school: the line keeps its own.
        If cmbEscola.Enabled AndAlso cmbEscola.SelectedIndex > 0 Then
            nova.CodigoEscola = cmbEscola.SelectedValue
            nova.NomeEscola = cmbEscola.Text
        End If
        If txtOrdem.Enabled Then nova.OrdemPreferencia = CInt(Val(txtOrdem.Text))
        If cmbCurso.SelectedIndex >= 0 Then
            nova.CodigoCurso = cmbCurso.SelectedValue
            nova.NomeCurso = cmbCurso.Text
        End If
        nova.DisciplinasDesejadas = txtOpcoes.Text.Split(","c).Select(Function(d) d.Trim()).Where(Function(d) d <> "").ToList()
        nova.TemIrmaosNaEscola = ckbIrmaos.Checked
        nova.NomesIrmaos = txtIrmaos.Text
        nova.FrequentouIpssDaArea = ckbIPSS.Checked

        ' The record keeps its lines by their order, so two lines cannot share one.
        If candidatura.LinhasCandidatura.Any(Function(x) x IsNot linha AndAlso x.OrdemPreferencia = nova.OrdemPreferencia) Then
            EnsinoBasico.MyMsg.W("Já existe outra opção com a ordem " & nova.OrdemPreferencia & ".")
            Return
        End If

        Dim resposta = CentralCandidaturasService.EnviaCandidaturas(candidatura.CodigoMunicipio, candidatura.AnoLetivo, SharedFunctions.GetCodAgrupamento(), nova, "/api/candidaturas/AtualizaLinhaCandidatura", SessionHelper.Username)
        If resposta.Status = HttpStatusCode.OK Then
            candidatura.LinhasCandidatura.Remove(linha)
            RaiseEvent AtualizaDados(nova)
            Close()
        Else
            EnsinoBasico.MyMsg.W("Não foi possível comunicar com a central do município")
        End If
    End Sub

End Class
