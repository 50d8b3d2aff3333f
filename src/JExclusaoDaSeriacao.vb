' Edits one candidature's exclusion from seriation, family-allowance bracket, special-needs flags
' and validation state, and sends the changes to the municipal central. Populate must run first:
' it stores the candidature in the field cand, which every handler reads, and fills the controls
' from it. Saving copies control values into a DadosDoCabecalho model posted to the central; only
' an OK status closes the form and raises AtualizaInformacao. The validation box, merge and
' deferral actions call the central directly and report back through AtualizaCandidatura or
' AtualizaInformacao.
Imports InovarSisoDal.CentralCandidaturas, InovarMais.Core
Imports EnsinoBasico
Imports System.Net
Imports InovarServices

Public Class JExclusaoDaSeriacao

    Event AtualizaInformacao(ByVal excluido As Boolean, ByVal cei As Boolean, ByVal reduz As Boolean, ByVal abono As Integer)
    Event AtualizaCandidatura(ByVal candidatura As CandidaturaCab)
    ''' <summary>
    ''' Assigned only in Populate; every handler dereferences it without a check.
    ''' </summary>
    Dim cand As CandidaturaCab

    Sub Populate(ByVal candidatura As CandidaturaCab, ByVal CentralPermiteEdicao As Boolean)
        ' Must come before the next line, because setting the exclusion box can fire its
        ' CheckedChanged handler, which reads cand to preselect the stored justification.
        cand = candidatura
        ckbExcluirDaSeriacao.Checked = cand.ExcluidaDaSeriacao
        ' Label and merge button appear only when the candidature has no portal enrolment id (null
        ' or empty).
        Label1.Visible = String.IsNullOrEmpty(candidatura.IdMatriculaDoPortal)
        btFundir.Visible = String.IsNullOrEmpty(candidatura.IdMatriculaDoPortal)
        ' For a deferral the reason combo is hidden, so EnviaDados keeps the stored justification
        ' instead of reading the combo.
        If CandidaturasController.VerificaSeAdiamento(cand.JustificacaoDaExclusao) Then
            lblAvisoAdiamento.Text = CandidaturasController.GetTextoAdiamento()
            lblAvisoAdiamento.Visible = True
            cmbMotivoDaExclusao.Visible = False
            btnAdiarIngresso.Visible = False
        Else
            lblAvisoAdiamento.Visible = False
            cmbMotivoDaExclusao.Visible = True
            ' AndAlso binds tighter than OrElse, so SessionHelper.Inovar alone shows the button
            ' even without a fifth-year line or edit permission.
            btnAdiarIngresso.Visible = cand.LinhasCandidatura.Any(Function(x) x.AnoCurricular = 5) AndAlso CentralPermiteEdicao OrElse SessionHelper.Inovar
        End If
        PreencheEscalaoAbonoFamilia()
        ' The list is filled first so this value has a row to match; 0 selects the "--" entry.
        cmbAbonoFam.SelectedValue = candidatura.EscalaoAbonoFamilia
        ckbCEI.Checked = candidatura.NeeCei
        CKBReduzTurma.Checked = candidatura.NeeReduzTurma
        ' Detached while loading so that reflecting stored data does not send a marking to the
        ' central through EnviaEstado.
        RemoveHandler ckbValidada.CheckedChanged, AddressOf ckbValidada_CheckedChanged
        ' Checked when any line belonging to the current grouping is already validated.
        ckbValidada.Checked = candidatura.LinhasCandidatura.Any(Function(x) x.CodigoAgrupamento = GetCodAgrupamento AndAlso x.Validada)
        AddHandler ckbValidada.CheckedChanged, AddressOf ckbValidada_CheckedChanged
    End Sub

    Private Sub PreencheEscalaoAbonoFamilia()
        Dim dt As New DataTable
        UiExtensions.SetStructure(dt)
        ' Key 0 shown as "--" means no bracket; keys 1 to 6 display their own number.
        dt.Rows.Add(0, "--")
        For i = 1 To 6
            dt.Rows.Add(i, i)
        Next
        dt.AcceptChanges()
        UiExtensions.SetDataSource(cmbAbonoFam, dt, "Key", "Value")
    End Sub

    Private Sub btnGuardar_Click(sender As System.Object, e As System.EventArgs) Handles btnGuardar.Click
        ' Index 0 is the entry selected by default when the list is filled, so it counts as no
        ' justification chosen; a deferral hides the combo and keeps its stored justification.
        If ckbExcluirDaSeriacao.Checked AndAlso cmbMotivoDaExclusao.Visible AndAlso cmbMotivoDaExclusao.SelectedIndex = 0 Then
            MyMsg.W("Tem de selecionar uma justificação para excluir a candidatura." & vbNewLine & "Candidaturas excluídas não serão colocadas pela central.")
        Else
            EnviaDados(True)
        End If
    End Sub

    Private Sub ckbExcluirDaSeriacao_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles ckbExcluirDaSeriacao.CheckedChanged
        cmbMotivoDaExclusao.Enabled = ckbExcluirDaSeriacao.Checked
        If ckbExcluirDaSeriacao.Checked Then
            PreencheMotivosDaExclusao()
        Else
            ' Unticking returns to the entry btnGuardar treats as no justification.
            cmbMotivoDaExclusao.SelectedIndex = 0
        End If
    End Sub


    Private Sub PreencheMotivosDaExclusao()
        ' Fills only once, so re-ticking the box keeps the earlier selection.
        If cmbMotivoDaExclusao.Items.Any Then Exit Sub
        Dim motivos As List(Of String) = CandidaturasController.GetListaDeJustificacoesExclusao(True)
        Dim dt As New DataTable
        dt.SetStructure(Of String, String)()
        motivos.ForEach(Sub(x) dt.Rows.Add(x, x))
        cmbMotivoDaExclusao.SetDataSource(dt)
        cmbMotivoDaExclusao.TrySetAutoDropDownWidth()
        ' Falls back to index 0 when the stored justification is not among the listed reasons.
        cmbMotivoDaExclusao.SelectedIndex = 0
        If motivos.Contains(cand.JustificacaoDaExclusao) Then
            cmbMotivoDaExclusao.SelectedValue = cand.JustificacaoDaExclusao
        End If
    End Sub

    Private Sub btnAdiarIngresso_Click(sender As System.Object, e As System.EventArgs) Handles btnAdiarIngresso.Click

        ' ConverterCandidatura runs only when the user answers yes.
        MyMsg.YN("Ao adiar o ingresso no 1º ano irá apagar esta candidatura." & Environment.NewLine & "A candidatura de continuação no pré-escolar, manter-se-á visivel na lista de candidatos ao pré-escolar." & Environment.NewLine & "Deseja adiar o ingresso?", AddressOf ConverterCandidatura, Nothing)
    End Sub

    Private Sub ConverterCandidatura()
        CentralCandidaturasService.EnviaAdiarIngresso(cand.Id)
        Me.Close() : Me.Dispose()
        ' Reports the candidature's exclusion flag as stored, together with the current flag and
        ' bracket controls.
        RaiseEvent AtualizaInformacao(cand.ExcluidaDaSeriacao, ckbCEI.Checked, CKBReduzTurma.Checked, CInt(cmbAbonoFam.SelectedValue))
    End Sub

    ''' <summary>
    ''' With enviaExclusao False only the other header fields are sent and cand's exclusion fields
    ''' stay as they are.
    ''' </summary>
    Public Sub EnviaDados(ByVal enviaExclusao As Boolean)
        If enviaExclusao Then
            cand.ExcluidaDaSeriacao = ckbExcluirDaSeriacao.Checked
            If cmbMotivoDaExclusao.Visible Then
                ' Ticked with reason "X" stores "X"; unticked stores an empty justification.
                cand.JustificacaoDaExclusao = If(cand.ExcluidaDaSeriacao, cmbMotivoDaExclusao.GetItemText(cmbMotivoDaExclusao.SelectedItem), "")
            Else
                ' With the combo hidden, an excluded candidature keeps its justification and a
                ' non-excluded one has it cleared.
                If Not cand.ExcluidaDaSeriacao Then cand.JustificacaoDaExclusao = ""
            End If
        End If
        Dim model As New DadosDoCabecalho
        model.NumeroDeIdentificacao = cand.NumeroDeIdentificacao
        model.AnoLetivo = cand.AnoLetivo
        ' Grouping and school come from the previous year, while CodigoAgrupamentoMISIEnvio below
        ' uses the current grouping.
        model.CodigoAgrupamento = cand.CodigoAgrupamentoAnoAnterior
        model.CodigoEscola = cand.CodigoEscolaAnoAnterior
        model.CodigoMunicipio = cand.CodigoMunicipio
        model.NEECEI = ckbCEI.Checked
        model.ReduzTurma = CKBReduzTurma.Checked
        model.PaisMenoresEEstudantes = cand.PaisEstudantesMenores
        model.Repetente = cand.Repetente
        model.Proveniencia = cand.Proveniencia
        model.CodigoAgrupamentoMISIEnvio = GetCodAgrupamento()
        model.ExcluidaDaSeriacao = cand.ExcluidaDaSeriacao
        model.JustificacaoDaExclusao = cand.JustificacaoDaExclusao
        model.EscalaoAbonoFamilia = CInt(cmbAbonoFam.SelectedValue)
        model.CandidaturaTardia = cand.CandidaturaTardia
        model.EEDelegadoNaoResidente = cand.EncarregadoDelegadoNaoResidente
        Dim response = CentralCandidaturasService.EnviaCandidaturas(cand.CodigoMunicipio, cand.AnoLetivo, cand.CodigoAgrupamentoMISIEnvio, model, "/api/candidaturas/AtualizaDadosCandidatura", "")
        ' On any other status the form stays open and no event is raised, though cand already
        ' holds the edited exclusion values.
        If response.Status = HttpStatusCode.OK Then
            Me.Close() : Me.Dispose()
            RaiseEvent AtualizaInformacao(cand.ExcluidaDaSeriacao, ckbCEI.Checked, CKBReduzTurma.Checked, CInt(cmbAbonoFam.SelectedValue))
            MyMsg.W("Candidatura atualizada com sucesso.")
        End If
    End Sub

    Private Sub ckbValidada_CheckedChanged(sender As Object, e As EventArgs) Handles ckbValidada.CheckedChanged
        EnviaEstado()
    End Sub

    Private Sub EnviaEstado()
        Dim cc As New CandidaturasController
        ' Local lines are updated only after the central accepts the marking, and only those of
        ' the current grouping.
        If cc.MarcaCandidatura(cand.Id, ckbValidada.Checked) Then
            For Each linha In cand.LinhasCandidatura
                If linha.CodigoAgrupamento = GetCodAgrupamento() Then linha.Validada = ckbValidada.Checked
            Next
            RaiseEvent AtualizaCandidatura(cand)
        Else
            MyMsg.W("Não foi possível comunicar com a central do município")
            ' The box goes back to the central's state without re-entering EnviaEstado, so the
            ' reset sends nothing.
            RemoveHandler ckbValidada.CheckedChanged, AddressOf ckbValidada_CheckedChanged
            ' Flips the box back to the state before the click.
            ckbValidada.Checked = Not ckbValidada.Checked
            AddHandler ckbValidada.CheckedChanged, AddressOf ckbValidada_CheckedChanged
        End If
    End Sub

    Private Sub btFundir_Click(sender As Object, e As EventArgs) Handles btFundir.Click
        Using f As New JPesquisaCandidaturaPortal
            ' refreshCandidatura is the callback the search dialog can invoke; ShowDialog blocks
            ' until it closes.
            f.Populate(cand, AddressOf refreshCandidatura)
            f.ShowDialog()
        End Using
    End Sub

    ''' <summary>
    ''' The parameter shadows the field, so the candidature raised is the one handed in by the
    ''' dialog, not cand.
    ''' </summary>
    Private Sub refreshCandidatura(ByVal cand As CandidaturaCab)
        RaiseEvent AtualizaCandidatura(cand)
        Me.Close() : Me.Dispose()
    End Sub
End Class
