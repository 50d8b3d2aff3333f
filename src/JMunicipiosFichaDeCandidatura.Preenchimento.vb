' Fills a candidacy form for a municipal enrolment centre from the `candidatura` object, which
' callers may set before the form loads. The Load handler disables change tracking and the options
' group, fills the lookup combos, and then writes the candidacy's values into those combos. Next
' it fills the grid of school preferences and the applicant fields, enables the options group, and
' decides from the curricular years whether the centre accepts edits. Change tracking is switched
' back on last, so values written during loading never mark the form as modified.
Imports System.Drawing
Imports Gizmox.WebGUI.Forms
Imports InovarServices.EnsinoBasico
Imports InovarMais.Core.Extensions
Imports InovarServices
Imports InovarServices.GLOBAL_
Imports InovarMais.Core.Web
Imports InovarAlunos.EmbeddedResources

Partial Public Class JMunicipiosFichaDeCandidatura
    Inherits InovarMais.Core.Web.FormBase

    ''' <summary>
    ''' Shown, together with its text box, only when the candidacy carries a portal enrolment id.
    ''' </summary>
    Private WithEvents lblIDMatricula As Gizmox.WebGUI.Forms.Label
    Private WithEvents ckbNEEDeclarado As Gizmox.WebGUI.Forms.CheckBox

    ''' <summary>
    ''' The candidacy being displayed; when it is still Nothing at load time, an empty one is
    ''' created so every later step can read it.
    ''' </summary>
    Public Property candidatura As InovarSisoDal.CentralCandidaturas.CandidaturaCab

    Private Sub JMunicipiosFichaDeCandidatura_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Utilizador = SessionHelper.Username
        Dim AnoLetivoAtual = SharedFunctions.GetAnoLetivoCentral
        ' For a central year N, the field labels read "N-1/N" and the title gets " PARA N/N+1".
        Dim AnoLetivoAnterior = (AnoLetivoAtual - 1).ToString & "/" & AnoLetivoAtual.ToString

        Label8.Text = "Agrupamento em " & AnoLetivoAnterior
        Label9.Text = "Escola em " & AnoLetivoAnterior
        Text += " PARA " & AnoLetivoAtual.ToString & "/" & (AnoLetivoAtual + 1).ToString

        ' Changes inside GroupBox3 count as unsaved edits, except the validated checkbox, and
        ' warnings stay off until the last line of Load.
        Me.dirtyWarning.SetControlsToHandlerWhenDirty(GroupBox3)
        Me.dirtyWarning.RemoveControlToHandlerWhenDirty(ckbValidada)
        Me.dirtyWarning.SetWarningCostumeTemplate("AlertGravarGrande")
        Me.dirtyWarning.SetWarningsToEnableTo(False)
        Me.dirtyWarning.SetOriginalWarningControlTemplate()

        If candidatura Is Nothing Then candidatura = New InovarSisoDal.CentralCandidaturas.CandidaturaCab

        ' The options group stays disabled while its controls are filled and is re-enabled right
        ' after.
        grpOpcoes.Enabled = False

        ' The lookup sources are bound before PreencheDados so that its SelectedValue and Text
        ' assignments find matching items.
        preencheTipoIdent(cmbDocIdenEE)
        PreencheAgrupamentos()
        PreencheProveniencia()
        PreencheEscolas()
        PreencheEscalaoAbonoFamilia()
        PreencheDados()


        grpOpcoes.Enabled = True
        btnAreaInfluencia.Enabled = True

        ' Edit permission comes from the highest curricular year among the lines; with no lines,
        ' CentralPermiteEdicao keeps its previous value.
        If candidatura.LinhasCandidatura.Any Then
            CentralPermiteEdicao = SharedFunctions.CentralPermiteEdicao(candidatura.LinhasCandidatura.Max(Function(x) x.AnoCurricular))
        End If

        btnGuardar.Enabled = CentralPermiteEdicao

        ' IIf returns Object, hence ToString; when editing is allowed the tooltip is empty.
        Me.ToolTip1.SetToolTip(btnGuardar, IIf(CentralPermiteEdicao, "", "Central de matriculas não está disponível para receber modificações na candidatura").ToString)

        dirtyWarning.IsInEditMode = False
        dirtyWarning.SetWarningsToEnableTo(True)
    End Sub

    Public Sub SetReadOnly()
        ' Disabling the form disables every child control with it.
        Enabled = False
    End Sub

    Private Sub PreencheEscolas()

        ' With no lines the grid is left empty and the group title is not extended.
        dgEscolas.Rows.Clear()

        If Not candidatura.LinhasCandidatura.Any Then Exit Sub

        ' The title gets the year description of the first line only and is appended with &=, so
        ' each call adds another suffix.
        grpOpcoes.Text &= " (" & candidatura.LinhasCandidatura.FirstOrDefault.AnoDescricao & ")"

        Dim anosCurr As List(Of Tuple(Of Integer, String)) = CentralCandidaturasService.AnosCurricularesV2()

        ' Rows follow preference order; the Boolean columns show "Sim" or stay blank.
        For Each linha In candidatura.LinhasCandidatura.OrderBy(Function(x) x.OrdemPreferencia)

            Dim anoCurricular = anosCurr.FirstOrDefault(Function(a) a.Item1 = linha.AnoCurricular)

            dgEscolas.Rows.Add(linha.OrdemPreferencia, _
                                linha.NomeEscola.ReduzNomeEscolaMunicipio(SharedFunctions.GetNomeMunicipio),
                                anoCurricular.Item2 & " / " & linha.NomeCurso.ReduzNomeCursoMunicipio,
                                linha.Disciplinas,
                               BoolToPT(linha.FrequentouIpssDaArea),
                               BoolToPT(linha.TemIrmaosNaEscola),
                               BoolToPT(linha.SitInfluenciaMoradaResidenciaEncEduc = InovarSisoDal.CentralCandidaturas.SITUACAOINFLUENCIA.INFLUENTE),
                               BoolToPT(linha.SitInfluenciaMoradaTrabalhoEncEduc = InovarSisoDal.CentralCandidaturas.SITUACAOINFLUENCIA.INFLUENTE),
                               BoolToPT(linha.SitInfluenciaMoradaAluno = InovarSisoDal.CentralCandidaturas.SITUACAOINFLUENCIA.INFLUENTE),
                               BoolToPT(linha.ColocadaPorForcaMaior))

            ' Only rows for the user's own agrupamento get the edit icon and the line object in
            ' Tag. When the user's agrupamento is not in ListaAgrupamentos, every row gets them.
            If linha.CodigoAgrupamento = (SharedFunctions.GetCodAgrupamento) OrElse
               Not SharedFunctions.ListaAgrupamentos.Contains(SharedFunctions.GetCodAgrupamento) Then

                dgEscolas.LastRow.Cells(dgtImagem.Index).Value = MyResources.GetIcon(MyResourcesIcons.Editar)
                dgEscolas.LastRow.Tag = linha

            End If

            ' Rows of other agrupamentos are greyed; the pink set below for force-majeure
            ' invalidation overrides this grey.
            If linha.CodigoAgrupamento <> (SharedFunctions.GetCodAgrupamento) Then dgEscolas.LastRow.DefaultCellStyle.BackColor = System.Drawing.Color.FromArgb(241, 241, 241)

            If linha.InvalidadaPorForcaMaior Then
                dgEscolas.LastRow.ToolTipText(linha.JustificacaoForcaMaior)
                dgEscolas.LastRow.DefaultCellStyle.BackColor = System.Drawing.Color.LightPink
            End If

            If linha.ColocadaPorForcaMaior Then dgEscolas.LastRow.Cells(dgtPS.Index).ToolTipText = "Candidato pré-selecionado para esta oferta"

        Next

    End Sub

    ''' <summary>
    ''' Returns an empty string for False, so unset flags show as blank cells rather than "Não".
    ''' </summary>
    Private Function BoolToPT(val As Boolean) As String
        If val Then
            Return "Sim"
        Else
            Return ""
        End If
    End Function

    Private Sub PreencheEscalaoAbonoFamilia()

        Dim dt As New DataTable
        ' The bound member names below are "Key" and "Value", matching the columns the rows are
        ' added into.
        dt.SetStructure

        ' Key 0 with "--" stands for no escalão; keys 1 to 6 show their own number.
        dt.Rows.Add(0, "--")
        For i = 1 To 6
            dt.Rows.Add(i, i)
        Next

        dt.AcceptChanges()
        cmbAbonoFam.SetDataSource(dt, "Key", "Value")

    End Sub

    Private Sub preencheTipoIdent(combo As Gizmox.WebGUI.Forms.ComboBox)
        Dim S As New UtilService
        combo.DataSource = S.DaTipoIdentificacao()
        ' Member names are set after DataSource here, unlike PreencheProveniencia, which sets them
        ' before binding.
        combo.ValueMember = "PKTipoIdent"
        combo.DisplayMember = "TipoIdent"
    End Sub

    Sub PreencheProveniencia()
        Dim proveniencias As List(Of Tuple(Of Integer, String)) = CentralCandidaturasService.Proveniencia()
        cmbProveniencia.ValueMember = "Item1"
        cmbProveniencia.DisplayMember = "Item2"

        cmbProveniencia.DataSource = proveniencias
    End Sub

    Sub PreencheDados()

        Dim descCei As String = "Com necessidades educativas específicas de acordo com o previsto nos artigos 27.º e 36.º do Decreto -Lei n.º 54/2018, de 6 de julho, na redação conferida pela Lei n.º 116/2019, de 13 de setembro."
        Dim textCei As String = "PEI ou apoio CAA"
        ' The PS column is hidden only when no line has an admission count above zero and at least
        ' one line is marked ColocadaPorForcaMaior; the freed 25 pixels go to the options column.
        dgtPS.Visible = candidatura.LinhasCandidatura.Any(Function(x) x.NumeroAlunosAdmissao > 0) Or Not candidatura.LinhasCandidatura.Any(Function(x) x.ColocadaPorForcaMaior)
        If Not dgtPS.Visible Then dgtOpcoes.Width += 25

        ckbCEI.Text = textCei
        Me.ToolTip1.SetToolTip(ckbCEI, descCei)
        Me.ToolTip1.SetToolTip(btnCei, descCei)
        ' A postponement recorded in the exclusion justification replaces the exclusion controls
        ' with the postponement notice; otherwise the exclusion flag is shown and loaded.
        If CandidaturasController.VerificaSeAdiamento(candidatura.JustificacaoDaExclusao) Then
            ckbExcluirDaSeriacao.Visible = False
            cmbMotivoDaExclusao.Visible = False
            lblAvisoAdiamento.Text = CandidaturasController.GetTextoAdiamento
            lblAvisoAdiamento.Visible = True
        Else
            ckbExcluirDaSeriacao.Visible = True
            cmbMotivoDaExclusao.Visible = True
            lblAvisoAdiamento.Visible = False
            ckbExcluirDaSeriacao.Checked = candidatura.ExcluidaDaSeriacao
        End If

        If SharedFunctions.ProcessoOculto(candidatura.NumeroDeIdentificacao) = False Then
            ' A process number of 0 is shown as blank, and the box is left untouched when the
            ' process is hidden for this identification number.
            txtProcesso.Text = If(candidatura.Processo = 0, "", candidatura.Processo.ToString)
        End If

        lblIDMatricula.Visible = False : txtIDMatricula.Visible = False

        If String.IsNullOrEmpty(candidatura.IdMatriculaDoPortal) = False Then
            lblIDMatricula.Visible = True : txtIDMatricula.Visible = True
            txtIDMatricula.Text = candidatura.IdMatriculaDoPortal
        End If

        txtDocIndAluno.Text = candidatura.NumeroDeIdentificacao
        txtNomeAluno.Text = candidatura.NomeAluno
        ' The sentinel birth date is replaced by today's date; real dates are converted to local
        ' time as day-month-year.
        txtDtnNascimento.Text = If(candidatura.DataNascimento = New Date(1900, 1, 1), Date.Now.To_ddmmyyyy_ZeroPadded, candidatura.DataNascimento.ToLocalTime().ToString("dd-MM-yyyy"))
        txtMoradaAluno.Text = candidatura.MoaradaAluno
        ' The all-zero postal code is treated as empty; the same rule applies to the guardian's
        ' home and work codes below.
        txtCodPostalAluno.Text = If(candidatura.CodigoPostalAluno = "0000-000", "", candidatura.CodigoPostalAluno)
        txtLocalidadeAluno.Text = candidatura.LocalidadeAluno
        ckbNEEDeclarado.Checked = candidatura.NEEDeclarado
        ' Each handler is detached while its checkbox is set from data, so loading does not run
        ' its change logic; lblRTP then reflects either flag.
        RemoveHandler CKBReduzTurma.CheckedChanged, AddressOf CKBReduzTurma_CheckedChanged
        CKBReduzTurma.Checked = candidatura.NeeReduzTurma
        AddHandler CKBReduzTurma.CheckedChanged, AddressOf CKBReduzTurma_CheckedChanged
        RemoveHandler ckbCEI.CheckedChanged, AddressOf ckbCEI_CheckedChanged
        ckbCEI.Checked = candidatura.NeeCei
        AddHandler ckbCEI.CheckedChanged, AddressOf ckbCEI_CheckedChanged
        lblRTP.Visible = CKBReduzTurma.Checked OrElse ckbCEI.Checked
        CKBPaisMenoresEEstudantes.Checked = candidatura.PaisEstudantesMenores
        ckbEncarregadoDelegadoNaoResidente.Checked = candidatura.EncarregadoDelegadoNaoResidente
        ckbTardia.Checked = candidatura.CandidaturaTardia
        cmbDocIdenEE.SelectedValue = candidatura.TipoDocIDEncEduc
        txtDocIndEE.Text = candidatura.DocumentoIDEncEduc
        txtNomeEE.Text = candidatura.NomeEncEduc
        txtMoradaResidenciaEE.Text = candidatura.MoaradaResidenciaEncEduc
        txtCodPostalResidenciaEE.Text = If(candidatura.CodigoPostalResidenciaEncEduc = "0000-000", "", candidatura.CodigoPostalResidenciaEncEduc)
        txtLocalidadeResidenciaEE.Text = candidatura.LocalidadeResidenciaEncEduc
        txtMoradaEmpregoEE.Text = candidatura.MoaradaTrabalhoEncEduc
        txtCodPostalEmpregoEE.Text = If(candidatura.CodigoPostalTrabalhoEncEduc = "0000-000", "", candidatura.CodigoPostalTrabalhoEncEduc)
        txtLocalidadeEmpregoEE.Text = candidatura.LocalidadeTrabalhoEncEduc
        ckbRepetente.Checked = candidatura.Repetente
        cmbAgrupamento.SelectedValue = candidatura.CodigoAgrupamentoAnoAnterior
        cmbAbonoFam.SelectedValue = candidatura.EscalaoAbonoFamilia

        RemoveHandler ckbValidada.CheckedChanged, AddressOf ckbValidada_CheckedChanged
        ' Checked when at least one line is validated.
        ckbValidada.Checked = candidatura.LinhasCandidatura.Any(Function(x) x.Validada)
        AddHandler ckbValidada.CheckedChanged, AddressOf ckbValidada_CheckedChanged

        ' A filled process number locks the student's identity fields, including the process box
        ' itself.
        If txtProcesso.Text <> "" Then
            txtProcesso.Enabled = False
            txtDocIndAluno.Enabled = False
            txtCodPostalAluno.Enabled = False
            txtMoradaAluno.Enabled = False
            txtDtnNascimento.Enabled = False
            txtNomeAluno.Enabled = False
        End If

        cmbAgrupamento.SelectedValue = candidatura.CodigoAgrupamentoAnoAnterior
        cmbEscola.SelectedValue = candidatura.CodigoEscolaAnoAnterior

        ' Proveniencia is matched by display text, not by value.
        cmbProveniencia.Text = candidatura.Proveniencia

        If candidatura.ImportadaDoPortal Then TrancarFormPorImportacao()


        ckbTardia.Visible = candidatura.LinhasCandidatura.Any(Function(x) x.AnoCurricular >= 2)
        CKBPaisMenoresEEstudantes.Visible = candidatura.LinhasCandidatura.Any(Function(x) x.EhSuperior)
        ' And binds tighter than Or here, so an Inovar session always shows the button; otherwise
        ' it needs a higher-education line and edit permission.
        btnAdiarIngresso.Visible = candidatura.LinhasCandidatura.Any(Function(x) x.EhSuperior) AndAlso CentralPermiteEdicao Or SessionHelper.Inovar
    End Sub

    Private Sub DestrancaFormParaEscolaAnoAnterior()
        ' Applies only when the previous-year agrupamento is the current one; the student is found
        ' by process number, and a new, unsaved IdentAluno means no match.
        If candidatura.CodigoAgrupamentoAnoAnterior <> SharedFunctions.GetCodAgrupamento Then Exit Sub
        Dim anoLectivo = candidatura.AnoLetivo - 1
        Dim identAluno = New InovarDal.DALIDENT.IdentAluno(InovarDal.DALIDENT.IdentAluno.Columns.NumeroProcesso, candidatura.Processo)
        If identAluno.IsNew Then Exit Sub
        Dim idMatricula As Integer = New InovarServices.EnsinoBasico.MatriculaService().DaIDMatriculaPeloAnoLectivo(identAluno.Pk_IdentAluno, anoLectivo)
        ' Extra fields become editable only when an enrolment exists for the previous school year
        ' and the centre accepts edits.
        If idMatricula > 0 AndAlso CentralPermiteEdicao Then EditaCamposExtra = True
    End Sub


End Class
