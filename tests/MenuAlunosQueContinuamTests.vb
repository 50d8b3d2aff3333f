Imports CentralMatriculas
Imports InovarSisoDal.CentralCandidaturas

' The continuation tab, its validation dialog and merge with a portal application,
' and the bulk school change.
Public Class MenuAlunosQueContinuamTests
    Implements IDisposable

    Private Const Agrupamento As Integer = 179901
    ''' <summary>
    ''' The control sits in a shown Form so its grid and dialogs behave as on screen.
    ''' </summary>
    Private ReadOnly janela As New Form
    Private ReadOnly ctrl As New MenuAlunosQueContinuam With {.Dock = DockStyle.Fill}

    Public Sub New()
        Sessao(Agrupamento)
        Insere("Escolas_MISI", "Cod_Escola", 2001, "Nome", "EB Velha", "Agrup_Id", Agrupamento)
        Insere("Escolas_MISI", "Cod_Escola", 2002, "Nome", "EB Nova", "Agrup_Id", Agrupamento)
        ' Class 80 holds the three pupils enrolled below, all with FK_Nivel 5.
        Insere("M_Turma", "PK_Turma", 80, "FK_Escola", 8, "AnoLectivo", AnoLetivoCentral, "Designacao", "A")
        ' Pupils of the level that applies for the 5th year (code 9), known by their tax number.
        For Each a In {Tuple.Create(1, "Ana"), Tuple.Create(2, "Bia"), Tuple.Create(3, "Caio")}
            ' NFiscal 790000001 to 790000003 equals the document numbers of the applications
            ' below, which ties each pupil to an application.
            Insere("I_IdentAluno", "PK_IdentAluno", a.Item1, "NumeroProcesso", 100 + a.Item1, "Nome", a.Item2, "Id_TipoDocIdent", 3, "OutroDocIdent", "P-" & a.Item1, "NFiscal", 790000000 + a.Item1)
            Insere("M_Matricula", "PK_Matricula", 200 + a.Item1, "FK_Aluno", a.Item1, "FK_Turma", 80, "FK_SituacaoDaMatricula", 1, "FK_Nivel", 5)
        Next
        ' A validated line is what gives Ana's row its MediumAquamarine color.
        Dim validada = Linha(Agrupamento, 2001, 9)
        validada.Validada = True
        ' Bia is excluded with the deferral text, which makes her row LightPink and lets the
        ' deferral test save without a reason.
        Dim excluida = Candidatura("790000002", "Bia", Linha(Agrupamento, 2001, 9))
        excluida.ExcluidaDaSeriacao = True
        excluida.JustificacaoDaExclusao = CandidaturasController.GetTextoAdiamento()
        ' Caio has two applications with the same number: a continuation with previous school
        ' 1999, and a portal one at 2002. The merge test joins these two.
        Dim continuacao = Candidatura("790000003", "Caio", Linha(Agrupamento, 2001, 9))
        continuacao.CodigoEscolaAnoAnterior = 1999
        Dim portal = Candidatura("790000003", "Caio", Linha(Agrupamento, 2002, 9))
        portal.ImportadaDoPortal = True
        portal.IdMatriculaDoPortal = "P-13"
        Envia(Candidatura("790000001", "Ana", validada), excluida, continuacao, portal)
        CentralCandidaturasService.EnviaCandidaturas(Municipio, AnoLetivoCentral, Agrupamento, New LogCandidaturas With {.CodAnoCurricular = 9, .AnoLetivo = AnoLetivoCentral.ToString()}, "api/candidaturas/RecebeLog", "teste")
        janela.Controls.Add(ctrl)
        janela.Show()
        ' Populate and then the year handler must both run for code 9, so that each test starts
        ' with the grid filled.
        ctrl.Populate(9)
        ctrl.cmbAno_SelectedValueChanged(9)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Message boxes left open are closed before the window is disposed.
        FechaMensagens()
        janela.Dispose()
    End Sub

    Private Function Fila(nome As String, Optional doPortal As Boolean = False) As DataGridViewRow
        ' Rows are matched by name and by the portal flag of the row object, since Caio has two
        ' rows. Single fails on zero or several matches.
        Return ctrl.DG.Rows.Cast(Of DataGridViewRow).Single(Function(r) CStr(r.Cells(0).Value) = nome AndAlso CType(r.Tag, MenuAlunosQueContinuam.DGRowObject).ImportadaDoPortal = doPortal)
    End Function

    Private Function Original(nome As String) As CandidaturaCab
        ' OriginalObject is the application behind the row, and its Id is used to read the central
        ' copy.
        Return CType(Fila(nome).Tag, MenuAlunosQueContinuam.DGRowObject).OriginalObject
    End Function

    ''' <summary>A click on the edit cell of the pupil's row, as the grid raises it.</summary>
    Private Sub Edita(nome As String)
        Clica(ctrl.DG, ctrl.dgtEditar.Index, Fila(nome).Index)
    End Sub

    Private Function NaCentral(id As Integer) As CandidaturaCab
        ' A new controller reads the stored application, so the checks see what was saved and not
        ' what the grid holds.
        Return New CandidaturasController().getCandidaturaByID(id)
    End Function

    <Fact>
    Public Sub ListaOsAlunosQueContinuamComAsCoresDoEstado()
        Assert.Equal({"Ana", "Bia", "Caio", "Caio"}, ctrl.DG.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells(0).Value)))
        Assert.Equal("N.º de alunos: 4", ctrl.Label6.Text)
        Assert.Equal(Color.MediumAquamarine, Fila("Ana").DefaultCellStyle.BackColor)
        Assert.Equal(Color.LightPink, Fila("Bia").DefaultCellStyle.BackColor)
        ' Caio's continuation row is neither validated nor excluded, so it keeps no color.
        Assert.Equal(Color.Empty, Fila("Caio").DefaultCellStyle.BackColor)
        Assert.True(CBool(Fila("Caio", True).Cells(ctrl.dgtPortal.Index).Value))
        Assert.IsAssignableFrom(Of Image)(Fila("Ana").Cells(ctrl.dgtEditar.Index).FormattedValue)
        ' A click on the edit column's header (row -1), as Visual WebGUI raises it, opens nothing.
        Dim cellClick = CType(GetType(Gizmox.WebGUI.Forms.DataGridView).GetField("CellClickEvent", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(ctrl.DG), [Delegate])
        cellClick.DynamicInvoke(ctrl.DG, New Gizmox.WebGUI.Forms.DataGridViewCellEventArgs(ctrl.dgtEditar.Index, -1))
    End Sub

    <Fact>
    Public Sub ValidacaoGuardaExclusaoCeiReducaoEAbonoNaCentral()
        Dim id = Original("Caio").Id
        NoDialogo(Of JExclusaoDaSeriacao)(Sub() Edita("Caio"),
            Sub(d)
                d.ckbExcluirDaSeriacao.Checked = True
                d.btnGuardar.PerformClick()
                ' Without a reason: a warning, nothing sent, the dialog stays.
                Assert.Contains(Mensagens(), Function(m) m.StartsWith("Tem de selecionar uma justificação"))
                ' NaCentral shows that the exclusion was not stored.
                Assert.False(NaCentral(id).ExcluidaDaSeriacao)
                Assert.True(d.Visible)
                ' Reason index 1 is the one whose text is asserted after saving.
                d.cmbMotivoDaExclusao.SelectedIndex = 1
                d.ckbCEI.Checked = True
                d.CKBReduzTurma.Checked = True
                ' The benefit bracket chosen by value 3 must be stored as EscalaoAbonoFamilia 3.
                d.cmbAbonoFam.SelectedValue = 3
                d.btnGuardar.PerformClick()
            End Sub)
        Dim c = NaCentral(id)
        Assert.Equal({True, True, True}, {c.ExcluidaDaSeriacao, c.NeeCei, c.NeeReduzTurma})
        Assert.Equal("Candidatura duplicada (várias para o mesmo candidato/aluno)", c.JustificacaoDaExclusao)
        Assert.Equal(3, c.EscalaoAbonoFamilia)
        ' The row turns pink after saving, without a reload.
        Assert.Equal(Color.LightPink, Fila("Caio").DefaultCellStyle.BackColor)
        Assert.Contains("Candidatura atualizada com sucesso.", Mensagens())
        ' A search fills the grid again: the exclusion stays.
        ctrl.btnFiltro_Click("CAIO")
        Assert.Equal(Color.LightPink, Fila("Caio").DefaultCellStyle.BackColor)
    End Sub

    <Fact>
    Public Sub AdiamentoExcluidoGuardaSemPedirJustificacao()
        ' Bia's exclusion is a deferral: the reasons are hidden and her stored one is kept.
        Dim id = Original("Bia").Id
        ' Saving without choosing a reason succeeds here, unlike Caio's first attempt, because of
        ' Bia's stored deferral.
        NoDialogo(Of JExclusaoDaSeriacao)(Sub() Edita("Bia"), Sub(d) d.btnGuardar.PerformClick())
        Assert.Contains("Candidatura atualizada com sucesso.", Mensagens())
        Assert.Equal(CandidaturasController.GetTextoAdiamento(), NaCentral(id).JustificacaoDaExclusao)
    End Sub

    <Fact>
    Public Sub FundeComACandidaturaDoPortalEscolhida()
        Dim continuacao = Original("Caio")
        NoDialogo(Of JExclusaoDaSeriacao)(Sub() Edita("Caio"),
            Sub(d) NoDialogo(Of JPesquisaCandidaturaPortal)(Sub() d.btFundir.PerformClick(),
                Sub(p)
                    ' Only the pupil's portal application is offered.
                    Assert.Equal("P-13", Assert.Single(p.dgCandidaturas.Rows.Cast(Of DataGridViewRow)).Cells(p.dgtIdPortal.Index).Value)
                    ' The row is made current before the merge button, which acts on that row.
                    p.dgCandidaturas.CurrentCell = p.dgCandidaturas.Rows(0).Cells(0)
                    p.btnFundir.PerformClick()
                End Sub))
        ' After the merge, only one loaded application keeps Caio's number.
        Dim fundida = Assert.Single(ctrl.GetCandidaturasCarregadas(), Function(c) c.NumeroDeIdentificacao = "790000003")
        Assert.Equal("P-13", fundida.IdMatriculaDoPortal)
        ' The merged application takes the portal id and keeps the continuation's previous school.
        Assert.Equal(1999, NaCentral(fundida.Id).CodigoEscolaAnoAnterior)
        ' Asking for the continuation's old id gives an application with Id 0.
        Assert.Equal(0, NaCentral(continuacao.Id).Id)
    End Sub

    <Fact>
    Public Sub MudancaDeEscolaEmMassMudaAEscolaDasEscolhidas()
        ' The ids are taken before the change, since the tab reloads its rows afterwards.
        Dim ana = Original("Ana").Id, bia = Original("Bia").Id
        NoDialogo(Of JMudancaDeEscolaEmMass)(Sub() ctrl.AbreMudancaDeEscola(),
            Sub(f)
                Dim escolas = f.cmbEscola.Items.Cast(Of Object).Select(Function(i) f.cmbEscola.GetItemText(i)).ToList()
                ' The "<Escola>" placeholder must appear only once, and first.
                Assert.Equal({"<Escola>"}, escolas.Where(Function(n) n = "<Escola>"))
                Assert.Equal("<Escola>", escolas.First())
                ' Only Ana is ticked, so Bia is the unchanged control case.
                f.dgCandidaturas.Rows.Cast(Of DataGridViewRow).First(Function(r) CStr(r.Cells(f.dgtNome.Index).Value) = "Ana").Cells(f.dgcEscolher.Index).Value = True
                ' Value 2002 is EB Nova.
                f.cmbEscola.SelectedValue = 2002
                f.btnMudar.PerformClick()
            End Sub)
        Assert.Equal(2002, NaCentral(ana).LinhasCandidatura.Single().CodigoEscola)
        Assert.Equal(2001, NaCentral(bia).LinhasCandidatura.Single().CodigoEscola)
        ' The tab is loaded again.
        Assert.Contains("Nova", CStr(Fila("Ana").Cells(ctrl.dgtEscola.Index).Value))
    End Sub

End Class
