' Handles the events of a municipal application form: it decides which controls can be edited,
' opens dialogs for the school lines and influence areas, and sends the header, proof attachment
' and validated state to the central applications service. The form's candidatura object is the
' shared state. Dialogs hand back a changed line through AtualizaDados or a whole replacement
' through AtualizaAreas. EnviaDados copies control values onto candidatura, builds the
' DadosDoCabecalho that is sent, and raises AtualizaCandidatura on success.
' dirtyWarning.IsInEditMode tracks unsaved edits, and the file dialogs fill ficheiroRTP and
' nomeFicheiroRTP for the later upload or download.
Imports System.Net
Imports System.IO
Imports System.Data.SqlClient
Imports EnsinoBasico
Imports InovarDal.DALMISI
Imports InovarMais.Core.Extensions
Imports InovarDal.Enumerados
Imports InovarSisoDal.CentralCandidaturas
Imports Gizmox.WebGUI.Common
Imports Gizmox.WebGUI.Common.Resources
Imports Gizmox.WebGUI.Forms


Partial Public Class JMunicipiosFichaDeCandidatura
	Inherits InovarMais.Core.Web.FormBase

	''' <summary>
	''' EditaCamposExtra ends true only when the central allows editing and either the application
	''' was entered manually, or it was imported and the current agrupamento is the one on the
	''' preference-1 line.
	''' </summary>
	Private Sub TrancarFormPorImportacao()

		EditaCamposExtra = False

		' AndAlso short-circuits, so Find only runs for imported applications while editing is
		' allowed; in that case a line with OrdemPreferencia 1 must exist, because Find returns
		' Nothing otherwise.
		If (CentralPermiteEdicao AndAlso candidatura.ImportadaDoPortal AndAlso SharedFunctions.GetCodAgrupamento() = candidatura.LinhasCandidatura.Find(Function(x) x.OrdemPreferencia = 1).CodigoAgrupamento) Then
			' candidatura importada do portal num agrupamento público dos agrupamentos do municipio, o agrupamento que a contratualizou
			EditaCamposExtra = True
		ElseIf (CentralPermiteEdicao AndAlso Not candidatura.ImportadaDoPortal AndAlso SharedFunctions.GetCodAgrupamento() = candidatura.CodigoAgrupamentoMISIEnvio) Then
			' candidatura colocada manualmente num agrupamento público, o que registou a candidatura
			EditaCamposExtra = True
		ElseIf (Not candidatura.ImportadaDoPortal AndAlso CentralPermiteEdicao) Then
			' candidatura manual
			EditaCamposExtra = True
		End If


		' This call runs before the Enabled assignments below, so for any control both touch, the
		' later assignment decides.
		DestrancaFormParaEscolaAnoAnterior()

		' Or does not short-circuit, so both sides are evaluated. The button shows whenever
		' SessionHelper.Inovar is true, whatever the lines or editing rights.
		btnAdiarIngresso.Visible = (candidatura.LinhasCandidatura.Any(Function(x) x.AnoCurricular = 5) AndAlso CentralPermiteEdicao) Or (SessionHelper.Inovar)

		ckbEncarregadoDelegadoNaoResidente.Enabled = EditaCamposExtra
		ckbTardia.Enabled = EditaCamposExtra
		ckbCEI.Enabled = EditaCamposExtra
		CKBReduzTurma.Enabled = EditaCamposExtra
		ckbRepetente.Enabled = EditaCamposExtra
		btnGuardar.Enabled = EditaCamposExtra
		CKBPaisMenoresEEstudantes.Enabled = EditaCamposExtra
		cmbAgrupamento.Enabled = EditaCamposExtra
		cmbEscola.Enabled = EditaCamposExtra

		' When editing is allowed, the identity fields stay locked. Otherwise every control in the
		' three group boxes is disabled, including any enabled just above that sit inside them.
		If EditaCamposExtra Then
			cmbProveniencia.Enabled = False
			txtNomeAluno.Enabled = False
			txtDocIndAluno.Enabled = False
			txtProcesso.Enabled = False
			txtCodPostalAluno.Enabled = False
		Else

			For Each ctrl As System.Windows.Forms.Control In GroupBox1.Controls
				ctrl.Enabled = False
			Next
			For Each ctrl As System.Windows.Forms.Control In GroupBox2.Controls
				ctrl.Enabled = False
			Next
			For Each ctrl As System.Windows.Forms.Control In GroupBox3.Controls
				ctrl.Enabled = False
			Next

			' For this one agrupamento code, the two school combos are enabled again even though
			' the form is locked.
			If SharedFunctions.GetCodAgrupamento() = 1105158 Then
				cmbAgrupamento.Enabled = True
				cmbEscola.Enabled = True
			End If
		End If
	End Sub

	''' <summary>
	''' Clicking the image column opens the line editor when the line belongs to the current
	''' agrupamento. Otherwise it opens the not-placed flag dialog when the current agrupamento is
	''' absent from ListaAgrupamentos, and in any other case it does nothing.
	''' </summary>
	Private Sub dgEscolas_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgEscolas.CellClick
		' Each row's Tag holds its CandidaturaLinha. Rows without one, and the header row, ignore clicks.
		If e.RowIndex < 0 Then Exit Sub
		Dim linha As CandidaturaLinha = dgEscolas.Rows(e.RowIndex).Tag

		If linha Is Nothing Then
			Exit Sub
		End If

		If e.ColumnIndex = dgtImagem.Index Then
			If linha.CodigoAgrupamento = SharedFunctions.GetCodAgrupamento() Then
				Dim form As New JMunicipiosInserirEscolaCandidatura
				form.PodeEditar = Me.CentralPermiteEdicao
				form.ImportadaDoPortal = candidatura.ImportadaDoPortal

				' variável com a próxima escola para outros casos
				form.outrasOpcoesProfissionais = candidatura.LinhasCandidatura.Where(Function(x) x.CursoProfissional AndAlso x.OrdemPreferencia <> linha.OrdemPreferencia).ToList()

				form.PopulateForm(linha, Me.candidatura)
				' The dialog's AtualizaDados event feeds the edited line back into this form's
				' candidatura.
				AddHandler form.AtualizaDados, AddressOf AtualizaDados
				form.ShowDialog()

			ElseIf Not SharedFunctions.ListaAgrupamentos().Contains(SharedFunctions.GetCodAgrupamento()) Then
				Dim form As New JSinalizarNaoColocado
				form.Populate(AddressOf AtualizaDados, linha)
				form.ShowDialog()
			End If
		End If
	End Sub

	''' <summary>
	''' Replaces the line with the same OrdemPreferencia and appends the new one. For example, with
	''' orders 1, 2 and 3, an edited order-2 line ends up last in the list, which is not re-sorted
	''' here. PreencheEscolas then redraws the grid.
	''' </summary>
	Private Sub AtualizaDados(linha As CandidaturaLinha)
		' Devia fazer refresh e surgia a form a vermelho
		dirtyWarning.IsInEditMode = False

		' Alterar os dados da linha de candidatura na candidatura
		Me.candidatura.LinhasCandidatura.RemoveAll(Function(x) x.OrdemPreferencia = linha.OrdemPreferencia)
		Me.candidatura.LinhasCandidatura.Add(linha)

		PreencheEscolas()
	End Sub

	Private Sub PreencheAgrupamentos()
		' The DisplayMember and ValueMember are set before DataSource, so the binding uses them as
		' soon as the list arrives.
		Dim agrupamentos = CentralCandidaturasService.DaAgrupamentosConcelho(SessionHelper.CodigoMunicipio)

		cmbAgrupamento.DisplayMember = "Nome_Agrupamento"
		cmbAgrupamento.ValueMember = "Cod_Agrupamento"
		cmbAgrupamento.DataSource = agrupamentos
	End Sub

	Private Sub PreencheCMBEscolas()
		' Index 0 never loads schools, so picking the first entry leaves cmbEscola with whatever
		' list it already had.
		If cmbAgrupamento.SelectedIndex > 0 Then

			Dim codAgrup As Integer = cmbAgrupamento.SelectedValue
			Dim escolas = CentralCandidaturasService.DaEscolaAgrupamento(codAgrup)

			cmbEscola.ValueMember = "Cod_Escola"
			cmbEscola.DisplayMember = "Nome"
			cmbEscola.DataSource = escolas

			' Proveniencia is changed only while the agrupamento combo has focus, so a selection
			' made in code during loading leaves the stored value alone.
			If cmbAgrupamento.Focused Then
				Dim agr As Agrupamentos_Misi = cmbAgrupamento.SelectedItem

				' The special code maps to proveniencia 1, a record whose Pk_AgrupamentoMISI is -1
				' maps to 2, and any other record takes the value the service returns for the
				' municipality and agrupamento.
				If agr.Cod_Agrupamento = 999999 Then
					cmbProveniencia.SelectedValue = 1
				ElseIf agr.Pk_AgrupamentoMISI = -1 Then
					cmbProveniencia.SelectedValue = 2
				Else

					cmbProveniencia.SelectedValue = CentralCandidaturasService.DaCodigoProveniencia(SharedFunctions.GetCodMunicipio(), agr.Cod_Agrupamento)
				End If
			End If
		End If
	End Sub

	Private Sub cmbAgrupamento_SelectedValueChanged(sender As Object, e As EventArgs) Handles cmbAgrupamento.SelectedValueChanged
		PreencheCMBEscolas()
		' For that code, the second school entry is selected once the list has loaded. Setting
		' index 1 needs at least two schools in the list.
		If CInt(cmbAgrupamento.SelectedValue) = 999999 Then
			cmbEscola.SelectedIndex = 1
		End If
	End Sub

	Private Sub JMunicipiosFichaDeCandidatura_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
		' With unsaved edits, every close attempt is cancelled and a question is shown instead.
		' Answering yes runs Fecha, which clears the flag before Close, so the second FormClosing
		' lets the form close.
		If (dirtyWarning.IsInEditMode) Then

			MyMsg.YN("Os dados não foram guardados." & vbCrLf &
				"Deseja sair sem gravar?", AddressOf Fecha, Nothing)
			e.Cancel = True
		End If
	End Sub

	Private Sub Fecha()
		dirtyWarning.IsInEditMode = False
		Me.Close()
	End Sub

	Private Sub txtLocalidadeAluno_Leave(sender As Object, e As EventArgs) Handles txtLocalidadeAluno.Leave
		If (txtCodPostalAluno.Text = txtCodPostalResidenciaEE.Text) Then
			'ALTERAÇÃO 16/06/2014
			'QUANDO SE MUDA A LOCALIDADE DO ALUNO, A LOCALIDADE DA RESIDENCIA DO EE SERA PREENCHIDA COM A LOCALIDADE DO ALUNO DESDE QUE O CODIGO POSTAL SEJA O MESMO
			txtLocalidadeResidenciaEE.Text = txtLocalidadeAluno.Text
		End If

	End Sub

	Private Sub btnAreaInfluencia_Click(sender As Object, e As EventArgs) Handles btnAreaInfluencia.Click
		If dirtyWarning.IsInEditMode Then
			' Corre o risco dos dados deste painel aparecerem sem serem guardados
			' podendo depois perder-se os dados que aqui não são guardados, mas no BD sim.

			Me.candidatura.LocalidadeTrabalhoEncEduc = txtLocalidadeEmpregoEE.Text
			Me.candidatura.CodigoPostalTrabalhoEncEduc = txtCodPostalEmpregoEE.Text
			Me.candidatura.MoaradaTrabalhoEncEduc = txtMoradaEmpregoEE.Text

		End If

		' Mostrar nova form areas de influencia
		Using form As New JEditarAreasInfluencia
			' The dialog gets the current object, and AtualizaAreas replaces Me.candidatura with
			' whatever the dialog passes back.
			form.PopulateForm(Me.candidatura)
			AddHandler form.AtualizaAreas, AddressOf AtualizaAreas
			form.CentralPermiteEdicao = CentralPermiteEdicao
			form.ShowDialog()
		End Using
	End Sub

	Private Sub AtualizaAreas(_candidatura As CandidaturaCab)
		Me.candidatura = _candidatura

	End Sub

	Private Sub btnGuardar_Click(sender As Object, e As EventArgs) Handles btnGuardar.Click
		' A escola das origens tem de estar escolhida, caso não esteja deve mostrar aviso
		If (cmbAgrupamento.Enabled AndAlso cmbAgrupamento.SelectedIndex > 0 AndAlso cmbEscola.Enabled AndAlso (cmbEscola.SelectedIndex <= 0)) Then
			EnsinoBasico.MyMsg.W("Tem de escolher a escola de frequência do ano anterior")
			Return
		End If

		' Index 0 of the reason combo counts as no justification.
		If ckbExcluirDaSeriacao.Visible AndAlso ckbExcluirDaSeriacao.Checked AndAlso cmbMotivoDaExclusao.SelectedIndex = 0 Then
			MyMsg.W("Tem de selecionar uma justificação para excluir a candidatura." & vbCrLf & "Candidaturas excluídas não serão colocadas pela central.")
			Return
		End If

		' Passing True makes EnviaDados copy the exclusion checkbox and reason onto the
		' application.
		EnviaDados(True)
	End Sub

	''' <summary>
	''' With enviaExclusao False, or when the exclusion checkbox is hidden, the stored exclusion
	''' values are sent unchanged.
	''' </summary>
	Public Sub EnviaDados(enviaExclusao As Boolean)
		Me.candidatura.NeeCei = ckbCEI.Checked
		Me.candidatura.NeeReduzTurma = CKBReduzTurma.Checked
		Me.candidatura.PaisEstudantesMenores = CKBPaisMenoresEEstudantes.Checked
		Me.candidatura.Repetente = ckbRepetente.Checked
		Me.candidatura.CandidaturaTardia = ckbTardia.Checked
		Me.candidatura.EncarregadoDelegadoNaoResidente = ckbEncarregadoDelegadoNaoResidente.Checked
		Me.candidatura.EscalaoAbonoFamilia = cmbAbonoFam.SelectedValue
		If enviaExclusao AndAlso ckbExcluirDaSeriacao.Visible Then
			Me.candidatura.ExcluidaDaSeriacao = ckbExcluirDaSeriacao.Checked
			' The justification stored is the displayed text of the selected reason, or an empty
			' string when the application is not excluded.
			Me.candidatura.JustificacaoDaExclusao = If(candidatura.ExcluidaDaSeriacao, cmbMotivoDaExclusao.GetItemText(cmbMotivoDaExclusao.SelectedItem), "")
		End If

		' The previous-year codes come from the combos only when both are enabled and both values
		' are non-zero. For example, with an agrupamento chosen but a school value of 0, the
		' stored codes are sent.
		Dim CodigoEscolaAnoAnterior As Integer = 0
		Dim CodigoAgrupamentoAnoAnterior As Integer = 0

		'ALTERAÇÂO 16/06/2014
		'CASO EXTRAIDO DE 'btnConfirmar_Click" PARA CANCELAR ALTERAÇÂO DE ESCOLA NA PERRMUTA
		If Not cmbAgrupamento.Enabled OrElse Not cmbEscola.Enabled OrElse
			(CInt(cmbAgrupamento.SelectedValue) = 0) OrElse (CInt(cmbEscola.SelectedValue) = 0) Then
			' Não posso assumir que apagaram a escola, mas sim que não alterou - logo, não envio o estabelecimento nem o agrupamento (ficam essas informações iguais à que importou ou preencheu manualmente) 

			CodigoAgrupamentoAnoAnterior = candidatura.CodigoAgrupamentoAnoAnterior
			CodigoEscolaAnoAnterior = candidatura.CodigoEscolaAnoAnterior
		Else
			CodigoEscolaAnoAnterior = cmbEscola.SelectedValue
			candidatura.CodigoEscolaAnoAnterior = cmbEscola.SelectedValue
			CodigoAgrupamentoAnoAnterior = cmbAgrupamento.SelectedValue
			candidatura.CodigoAgrupamentoAnoAnterior = cmbAgrupamento.SelectedValue
		End If

		' The header mixes fresh checkbox values with fields just copied onto candidatura.
		' Proveniencia is sent as the combo's display text, and CodigoAgrupamentoMISIEnvio is the
		' current agrupamento.
		Dim cabecalho As New DadosDoCabecalho

		cabecalho.NumeroDeIdentificacao = candidatura.NumeroDeIdentificacao
		cabecalho.AnoLetivo = candidatura.AnoLetivo
		cabecalho.CodigoAgrupamento = CodigoAgrupamentoAnoAnterior
		cabecalho.CodigoEscola = CodigoEscolaAnoAnterior
		cabecalho.CodigoMunicipio = candidatura.CodigoMunicipio
		cabecalho.NEECEI = ckbCEI.Checked
		cabecalho.ReduzTurma = CKBReduzTurma.Checked
		cabecalho.PaisMenoresEEstudantes = CKBPaisMenoresEEstudantes.Checked
		cabecalho.Repetente = ckbRepetente.Checked
		cabecalho.Proveniencia = cmbProveniencia.Text
		cabecalho.CodigoAgrupamentoMISIEnvio = SharedFunctions.GetCodAgrupamento()
		cabecalho.ExcluidaDaSeriacao = candidatura.ExcluidaDaSeriacao
		cabecalho.JustificacaoDaExclusao = candidatura.JustificacaoDaExclusao
		cabecalho.CandidaturaTardia = candidatura.CandidaturaTardia
		cabecalho.EEDelegadoNaoResidente = candidatura.EncarregadoDelegadoNaoResidente
		cabecalho.EscalaoAbonoFamilia = candidatura.EscalaoAbonoFamilia
		cabecalho.Processo = candidatura.Processo

		' An attachment is uploaded only if a file was picked in this form; the class-reduction and
		' the CEI proof share the application's one attachment. Attachment upload or delete happens
		' before the header is sent, so a failed header send still leaves that change applied.
		If (CKBReduzTurma.Checked OrElse ckbCEI.Checked) AndAlso Not String.IsNullOrEmpty(nomeFicheiroRTP) Then
			CentralCandidaturasService.EnviaAnexoRTP(candidatura.Id, ficheiroRTP, nomeFicheiroRTP, "/api/candidaturas/SaveRTP")
		End If

		' When both boxes are unchecked, the stored attachment is deleted. When a box is checked
		' but no new file was picked, nothing is uploaded or deleted.
		If Not CKBReduzTurma.Checked AndAlso Not ckbCEI.Checked Then
			CentralCandidaturasService.DeleteAnexoRTP("/api/candidaturas/DeleteRTP/{0}".FormatWith(candidatura.Id))
		End If
		Dim response = CentralCandidaturasService.EnviaCandidaturas(Of DadosDoCabecalho)(candidatura.CodigoMunicipio, candidatura.AnoLetivo, candidatura.CodigoAgrupamentoMISIEnvio, cabecalho, "/api/candidaturas/AtualizaDadosCandidatura", "")

		' Only an OK status clears the unsaved flag, raises AtualizaCandidatura and shows the
		' success message; any other status shows nothing here.
		If response.Status = HttpStatusCode.OK Then
			dirtyWarning.IsInEditMode = False
			RaiseEvent AtualizaCandidatura(candidatura)

			MyMsg.W("Candidatura atualizada com sucesso.")
		End If
	End Sub

	''' <summary>
	''' Has the FormClosedEventHandler signature and closes this form through Fecha, which clears
	''' the unsaved flag first.
	''' </summary>
	Private Sub AvisoFechado(sender As Object, e As FormClosedEventArgs)
		Fecha()

	End Sub

	Private Sub btnCei_Click(sender As Object, e As EventArgs) Handles btnCei.Click
		' The CEI help text is kept in the button's tooltip and shown here as a message.
		MyMsg.W(ToolTip1.GetToolTip(btnCei))
	End Sub

	Private Sub ckbValidada_CheckedChanged(sender As Object, e As EventArgs) Handles ckbValidada.CheckedChanged
		EnviaEstado()
	End Sub

	Private Sub EnviaEstado()

		Dim controller As New CandidaturasController()
		' On success, only the lines of the current agrupamento get the new Validada value locally
		' before listeners are told.
		If controller.MarcaCandidatura(candidatura.Id, ckbValidada.Checked) Then

			' Atualiza o estado nas linhas com prioridade do agrupamento
			For Each linha As CandidaturaLinha In candidatura.LinhasCandidatura
				If (linha.CodigoAgrupamento = SharedFunctions.GetCodAgrupamento()) Then
					linha.Validada = ckbValidada.Checked
				End If
			Next

			RaiseEvent AtualizaCandidatura(candidatura)
		Else
			MyMsg.W("Não foi possível comunicar com a central do município")
			' The checkbox goes back to the central's state with its handler detached, so the
			' reset does not call EnviaEstado again.
			RemoveHandler ckbValidada.CheckedChanged, AddressOf ckbValidada_CheckedChanged
			ckbValidada.Checked = Not ckbValidada.Checked
			AddHandler ckbValidada.CheckedChanged, AddressOf ckbValidada_CheckedChanged
		End If
	End Sub

	Private Sub btnAdiarIngresso_Click(sender As Object, e As EventArgs) Handles btnAdiarIngresso.Click
		'Mostrar Aviso
		Dim aviso As String
		' Only shows a confirmation, and ConverterCandidatura runs when the user answers yes.
		aviso = "Ao adiar o ingresso no 1º ano irá apagar esta candidatura." & Environment.NewLine
		aviso += "A candidatura de continuação no pré-escolar, manter-se-á visivel na lista de candidatos ao pré-escolar." & Environment.NewLine
		aviso += "Deseja adiar o ingresso?"

		'Mostrar a aviso
		MyMsg.YN(aviso, AddressOf ConverterCandidatura, Nothing)
	End Sub
	''' <summary>
	''' Sends the postpone request for this application's Id, then closes and disposes the form.
	''' </summary>
	Private Sub ConverterCandidatura()
		CentralCandidaturasService.EnviaAdiarIngresso(candidatura.Id)
		Me.Close()
		Me.Dispose()
	End Sub

	Private Sub ckbExcluirDaSeriacao_CheckedChanged(sender As Object, e As EventArgs) Handles ckbExcluirDaSeriacao.CheckedChanged
		' Unchecking resets the reason to index 0, which btnGuardar treats as no justification.
		cmbMotivoDaExclusao.Enabled = ckbExcluirDaSeriacao.Checked

		If ckbExcluirDaSeriacao.Checked Then
			PreencheMotivosDaExclusao()

		Else
			cmbMotivoDaExclusao.SelectedIndex = 0
		End If
	End Sub

	Private Sub PreencheMotivosDaExclusao()
		' The list loads only once, and later checks return here.
		If cmbMotivoDaExclusao.Items.Any() Then Return

		Dim motivos As List(Of String) = CandidaturasController.GetListaDeJustificacoesExclusao(False)
		Dim table As New DataTable
		table.SetStructure(Of String, String)()

		' Key and Value both hold the reason text, so the stored justification can be matched
		' directly as the selected value.
		motivos.ForEach(Sub(x)
							table.Rows.Add(x, x)
						End Sub)

		cmbMotivoDaExclusao.SetDataSource(table, "Key", "Value")
		cmbMotivoDaExclusao.TrySetAutoDropDownWidth()

		cmbMotivoDaExclusao.SelectedIndex = 0
		' A stored justification that is not in the list leaves the selection at index 0.
		If (motivos.Contains(candidatura.JustificacaoDaExclusao)) Then
			cmbMotivoDaExclusao.SelectedValue = candidatura.JustificacaoDaExclusao
		End If
	End Sub

	''' <summary>
	''' Only the first picked file is read. GetFileName keeps just the name from the posted path,
	''' and both dialogs write the same two fields, so the last file picked is the one uploaded for
	''' either box.
	''' </summary>
	Private Sub OpenFileDialog1_FileOk(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles OpenFileDialog1.FileOk
		Dim fichernome As HttpPostedFileHandle = OpenFileDialog1.Files(0)


		Using fichero As FileStream = New FileStream(fichernome.FileName, IO.FileMode.Open)
			ficheiroRTP = fichero.ToByteArray(8192)
			nomeFicheiroRTP = System.IO.Path.GetFileName(fichernome.PostedFileName)

			' Ao aceitar um ficheiro, faz o mesmo que marcar a caixa de seleção
			RemoveHandler CKBReduzTurma.CheckedChanged, AddressOf CKBReduzTurma_CheckedChanged
			CKBReduzTurma.Checked = True
			lblRTP.Visible = True
			AddHandler CKBReduzTurma.CheckedChanged, AddressOf CKBReduzTurma_CheckedChanged
		End Using

	End Sub
	Private Sub OpenFileDialog3_FileOk(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles OpenFileDialog3.FileOk
		Dim fichernome As HttpPostedFileHandle = OpenFileDialog3.Files(0)


		Using fichero As FileStream = New FileStream(fichernome.FileName, IO.FileMode.Open)
			' Same steps as the class-reduction dialog, but the CEI box is the one that gets
			' checked.
			ficheiroRTP = fichero.ToByteArray(8192)
			nomeFicheiroRTP = System.IO.Path.GetFileName(fichernome.PostedFileName)

			' Ao aceitar um ficheiro, faz o mesmo que marcar a caixa de seleção
			RemoveHandler ckbCEI.CheckedChanged, AddressOf ckbCEI_CheckedChanged
			ckbCEI.Checked = True
			lblRTP.Visible = True
			AddHandler ckbCEI.CheckedChanged, AddressOf ckbCEI_CheckedChanged
		End Using
	End Sub

	Private Sub lblRTP_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lblRTP.LinkClicked
		' A file picked in this session is served from memory. Otherwise the stored attachment is
		' fetched from the service by the application Id.
		If ficheiroRTP IsNot Nothing AndAlso ficheiroRTP.Length > 0 Then
			SendFile(ficheiroRTP, nomeFicheiroRTP, InovarMais.Core.Shared.DownloadContentType.Attachment)
		Else
			' Vou buscar o ficheiro ao WebApi
			Dim anexo As Tuple(Of String, Byte()) = CentralCandidaturasService.GetFile("/api/candidaturas/GetRTP/{0}".FormatWith(candidatura.Id))
			SendFile(anexo.Item2, anexo.Item1, InovarMais.Core.Shared.DownloadContentType.Attachment)
		End If
	End Sub
	''' <summary>
	''' A check is undone at once and the file dialog opens. The box becomes checked only when
	''' FileOk accepts a file, so it cannot stay checked without a file picked here.
	''' </summary>
	Private Sub CKBReduzTurma_CheckedChanged(sender As Object, e As EventArgs)

		If CKBReduzTurma.Checked Then
			' Abrir a form para se submeter o ficheiro
			RemoveHandler CKBReduzTurma.CheckedChanged, AddressOf CKBReduzTurma_CheckedChanged
			CKBReduzTurma.Checked = False
			AddHandler CKBReduzTurma.CheckedChanged, AddressOf CKBReduzTurma_CheckedChanged
			OpenFileDialog1.Title = "Anexar comprovativo da sinalização"
			OpenFileDialog1.ShowDialog()
		Else
			lblRTP.Visible = False
		End If
	End Sub

	''' <summary>
	''' Works like the class-reduction handler, but for the CEI proof through OpenFileDialog3.
	''' </summary>
	Private Sub ckbCEI_CheckedChanged(sender As Object, e As EventArgs)

		If ckbCEI.Checked = True Then
			' Abrir a form para se submeter o ficheiro
			RemoveHandler ckbCEI.CheckedChanged, AddressOf ckbCEI_CheckedChanged
			ckbCEI.Checked = False
			AddHandler ckbCEI.CheckedChanged, AddressOf ckbCEI_CheckedChanged
			OpenFileDialog3.Title = "Anexar comprovativo da sinalização"
			OpenFileDialog3.ShowDialog()
		Else
			lblRTP.Visible = False
		End If
	End Sub

	''' <summary>
	''' The signature for handlers that receive the updated CandidaturaCab.
	''' </summary>
	Public Delegate Sub AtualizaCandidaturaEventHandler(candidatura As CandidaturaCab)


End Class
