Imports CentralMatriculas
Imports InovarSisoDal.CentralCandidaturas

' A candidate's record, opened on an application from the central as the
' candidates' tab opens it; its lines' dialogs and the influence areas dialog.
Public Class JMunicipiosFichaDeCandidaturaTests
    Implements IDisposable

    Private Const Agrupamento As Integer = 172250
    Private Const Outro As Integer = 171000
    ''' <summary>
    ''' Collects every application passed to AtualizaCandidatura. Each fact gets a new list.
    ''' </summary>
    Private atualizadas As New List(Of CandidaturaCab)

    Public Sub New()
        Sessao(Agrupamento)
        ' Schools 1001 (this group) and 1002 (the other group).
        Insere("Escolas_MISI", "Cod_Escola", 1001, "Nome", "Escola Básica da Luz", "Agrup_Id", Agrupamento)
        Insere("Escolas_MISI", "Cod_Escola", 1002, "Nome", "Escola Básica do Rio", "Agrup_Id", Outro)
        Insere("CentralCursos", "Codigo", 7, "Nome", "Ensino Básico", "AnoCurricularInicial", 5, "AnoCurricularFinal", 13)
    End Sub

    ''' <summary>
    ''' xUnit calls Dispose after each fact, so message windows are closed even when an assertion
    ''' failed.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        FechaMensagens()
    End Sub

    ''' <summary>Sends the application and reads it back by its id, as the candidates' tab does.</summary>
    Private Shared Function NaCentral(cab As CandidaturaCab) As CandidaturaCab
        Envia(cab)
        ' Finds the central's Id by identification in the year-5 list, then reads the full
        ' application by that Id. The tests later reread it by cab.Id.
        Dim id = New CandidaturasController().getCandidaturas(5).Single(Function(c) c.NumeroDeIdentificacao = cab.NumeroDeIdentificacao).Id
        Return New CandidaturasController().getCandidaturaByID(id)
    End Function

    Private Function Abre(cab As CandidaturaCab) As JMunicipiosFichaDeCandidatura
        ' The form is shown modeless, so the test works on it directly without NoDialogo.
        Dim form As New JMunicipiosFichaDeCandidatura With {.candidatura = cab, .CentralPermiteEdicao = True}
        AddHandler form.AtualizaCandidatura, Sub(c) atualizadas.Add(c)
        form.Show()
        Return form
    End Function

    <Fact>
    Public Sub MostraEGuardaOCabecalhoDeUmaCandidaturaManual()
        Dim cab = NaCentral(Candidatura("CC 30000001", "Ana Luz", LinhaDe(Agrupamento, 1001, 1), LinhaDe(Outro, 1002, 2)))
        Using form = Abre(cab)
            Assert.Equal({"Ana Luz", "CC 30000001"}, {form.txtNomeAluno.Text, form.txtDocIndAluno.Text})
            Assert.Equal(2, form.dgEscolas.Rows.Count)
            ' The grid shows "EB da Luz", not the Escolas_MISI name inserted in the constructor.
            Assert.Equal("EB da Luz", form.dgEscolas.Rows(0).Cells(form.dgtEscola.Index).Value)
            Assert.False(form.txtIDMatricula.Visible)
            Assert.True(form.btnGuardar.Enabled)

            form.ckbRepetente.Checked = True
            form.btnGuardar.PerformClick()

            Assert.True(New CandidaturasController().getCandidaturaByID(cab.Id).Repetente)
            ' The event carries the same object the form was given, not a copy read back from the
            ' central.
            Assert.Same(cab, atualizadas.Single())
            Assert.Contains("Candidatura atualizada com sucesso.", Mensagens())

            ' Form1's user, not Inovar's, defers the entry of a 1st-year application: its lines go to pre-school.
            Assert.False(SessionHelper.Inovar)
            Assert.True(form.btnAdiarIngresso.Visible)
            form.btnAdiarIngresso.PerformClick()
            ' Confirms the deferral in its message window.
            Responde("Sim")
            ' After deferral, both lines carry curricular year 4.
            Assert.Equal({4, 4}, New CandidaturasController().getCandidaturaByID(cab.Id).LinhasCandidatura.Select(Function(l) l.AnoCurricular))
        End Using
    End Sub

    <Fact>
    Public Sub CandidaturaDoPortalDeOutroAgrupamentoAbreTrancada()
        ' A portal application whose first preference belongs to the other group.
        Dim enviada = Candidatura("CC 30000002", "Rui Rio", LinhaDe(Outro, 1002, 1), LinhaDe(Agrupamento, 1001, 2))
        enviada.ImportadaDoPortal = True
        enviada.IdMatriculaDoPortal = "P-77"
        Using form = Abre(NaCentral(enviada))
            Assert.True(form.txtIDMatricula.Visible)
            Assert.Equal("P-77", form.txtIDMatricula.Text)
            ' Another group's portal application: every field of the three boxes is locked.
            Assert.False(form.ckbRepetente.Enabled)
            Assert.False(form.txtNomeAluno.Enabled)
            Assert.False(form.cmbAgrupamento.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub ExcluirPedeJustificacaoEVerificarValidaNaCentral()
        Dim cab = NaCentral(Candidatura("CC 30000003", "Eva Exc", LinhaDe(Agrupamento, 1001, 1), LinhaDe(Outro, 1002, 2)))
        Dim controller As New CandidaturasController
        Using form = Abre(cab)
            form.ckbExcluirDaSeriacao.Checked = True
            form.btnGuardar.PerformClick()
            Assert.Contains(Mensagens(), Function(m) m.StartsWith("Tem de selecionar uma justificação"))
            Assert.False(controller.getCandidaturaByID(cab.Id).ExcluidaDaSeriacao)

            form.cmbMotivoDaExclusao.SelectedValue = "Candidatura criada por engano"
            form.btnGuardar.PerformClick()
            Dim naCentral = controller.getCandidaturaByID(cab.Id)
            Assert.True(naCentral.ExcluidaDaSeriacao)
            Assert.Equal("Candidatura criada por engano", naCentral.JustificacaoDaExclusao)

            ' Checking the box alone, without saving, updates the central.
            form.ckbValidada.Checked = True
            ' Only the group's own line is validated.
            Assert.Equal({True, False}, controller.getCandidaturaByID(cab.Id).LinhasCandidatura.OrderBy(Function(l) l.OrdemPreferencia).Select(Function(l) l.Validada))
            ' Two update events in total across the three actions.
            Assert.Equal(2, atualizadas.Count)
        End Using
    End Sub

    <Fact>
    Public Sub DocumentoDoReduzTurmaSobeAoGuardarEDesceNaLigacao()
        Dim cab = NaCentral(Candidatura("CC 30000004", "Rita RTP", LinhaDe(Agrupamento, 1001, 1)))
        Dim ficheiro = IO.Path.Combine(IO.Path.GetTempPath(), "rtp-teste.pdf")
        ' The four bytes the central must later return unchanged.
        IO.File.WriteAllBytes(ficheiro, {1, 2, 3, 4})
        Using form = Abre(cab)
            ' Checking the box opens a file dialog. NoDialogo(Of Form) takes the first visible
            ' modal form, and EscolheFicheiro types the path and presses Open.
            NoDialogo(Of Form)(Sub() form.CKBReduzTurma.Checked = True, Sub(dialogo) EscolheFicheiro(dialogo, ficheiro))
            Assert.True(form.CKBReduzTurma.Checked AndAlso form.lblRTP.Visible)
            form.btnGuardar.PerformClick()
        End Using
        ' Returns the file's name and bytes as Item1 and Item2.
        Dim anexo = CentralCandidaturasService.GetFile("/api/candidaturas/GetRTP/" & cab.Id)
        Assert.Equal("rtp-teste.pdf", anexo.Item1)
        Assert.Equal({1, 2, 3, 4}, anexo.Item2)

        ' Opened again, the link fetches the saved copy from the central.
        Dim pasta = If(Configuration.ConfigurationManager.AppSettings("DownloadsFolder"), "downloads")
        IO.File.Delete(IO.Path.Combine(pasta, "rtp-teste.pdf"))
        Using form = Abre(New CandidaturasController().getCandidaturaByID(cab.Id))
            Assert.True(form.lblRTP.Visible)
            ' The link is enabled before clicking so ClicaLink raises its click.
            form.lblRTP.Links(0).Enabled = True
            ClicaLink(form.lblRTP)
        End Using
        Assert.Equal({1, 2, 3, 4}, IO.File.ReadAllBytes(IO.Path.Combine(pasta, "rtp-teste.pdf")))
    End Sub

    <Fact>
    Public Sub DocumentoDoCEISobeAoGuardarEMostraALigacao()
        Dim cab = NaCentral(Candidatura("CC 30000008", "Cris CEI", LinhaDe(Agrupamento, 1001, 1)))
        Dim ficheiro = IO.Path.Combine(IO.Path.GetTempPath(), "cei-teste.pdf")
        IO.File.WriteAllBytes(ficheiro, {5, 6})
        Using form = Abre(cab)
            ' The CEI box opens the same file dialog.
            NoDialogo(Of Form)(Sub() form.ckbCEI.Checked = True, Sub(dialogo) EscolheFicheiro(dialogo, ficheiro))
            ' Choosing a CEI document does not check the reduced-class box.
            Assert.False(form.CKBReduzTurma.Checked)
            form.btnGuardar.PerformClick()
        End Using
        ' The CEI document is read back from the same GetRTP endpoint.
        Assert.Equal({5, 6}, CentralCandidaturasService.GetFile("/api/candidaturas/GetRTP/" & cab.Id).Item2)
        Using form = Abre(New CandidaturasController().getCandidaturaByID(cab.Id))
            Assert.True(form.lblRTP.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub EditarUmaLinhaSubstituiANaGrelhaENaCentral()
        Dim cab = NaCentral(Candidatura("CC 30000005", "Lia Linha", LinhaDe(Agrupamento, 1001, 1), LinhaDe(Outro, 1002, 2)))
        Using form = Abre(cab)
            NoDialogo(Of JMunicipiosInserirEscolaCandidatura)(
                Sub() Clica(form.dgEscolas, form.dgtImagem.Index, 0),
                Sub(dialogo)
                    Assert.Equal(1001, dialogo.cmbEscola.SelectedValue)
                    dialogo.txtOpcoes.Text = "Inglês, Francês"
                    dialogo.ckbIPSS.Checked = True
                    dialogo.btnGuardar.PerformClick()
                End Sub)
            Dim linha0 = form.dgEscolas.Rows(0)
            Assert.Equal({"Inglês, Francês", "Sim"}, {linha0.Cells(form.dgtOpcoes.Index).Value, linha0.Cells(form.dgtIPSS.Index).Value})
            ' The edited line replaces the first one: there are still two lines.
            Assert.Equal(2, form.candidatura.LinhasCandidatura.Count)
        End Using
        Dim gravada = New CandidaturasController().getCandidaturaByID(cab.Id).LinhasCandidatura.Single(Function(l) l.OrdemPreferencia = 1)
        ' The text "Inglês, Francês" is saved as two separate subjects.
        Assert.Equal({"Inglês", "Francês"}, gravada.DisciplinasDesejadas)
        Assert.True(gravada.FrequentouIpssDaArea)
    End Sub

    <Fact>
    Public Sub LinhaDeOutroAgrupamentoSinalizadaComoNaoColocada()
        Dim colocada = LinhaDe(Agrupamento, 1001, 1)
        ' The line is marked as placed.
        colocada.Colocada = True
        Dim cab = NaCentral(Candidatura("CC 30000006", "Nuno Nao", colocada))
        ' A group outside the central's list sees every line of the application.
        SessionHelper.CodigoAgrupamento = 170000
        Using form = Abre(cab)
            ' For this placed line, the same image-cell click opens the not-placed dialog.
            NoDialogo(Of JSinalizarNaoColocado)(Sub() Clica(form.dgEscolas, form.dgtImagem.Index, 0),
                                                Sub(dialogo) dialogo.btnSinalizar.PerformClick())
        End Using
        Assert.False(New CandidaturasController().getCandidaturaByID(cab.Id).LinhasCandidatura.Single().Colocada)
    End Sub

    <Fact>
    Public Sub AreaDeInfluenciaChegaACentralEAFicha()
        Dim cab = NaCentral(Candidatura("CC 30000007", "Ivo Area", LinhaDe(Agrupamento, 1001, 1)))
        Using form = Abre(cab)
            NoDialogo(Of JEditarAreasInfluencia)(Sub() form.btnAreaInfluencia.PerformClick(),
                                                 Sub(dialogo)
                                                     Assert.True(dialogo.btnGuardar.Enabled)
                                                     ' The combo's value is the enum's integer.
                                                     dialogo.cmbResidenciaAluno.SelectedValue = CInt(SITUACAOINFLUENCIA.INFLUENTE)
                                                     dialogo.btnGuardar.PerformClick()
                                                 End Sub)
            Assert.Equal(SITUACAOINFLUENCIA.INFLUENTE, form.candidatura.LinhasCandidatura.Single().SitInfluenciaMoradaAluno)
        End Using
        Assert.Equal(SITUACAOINFLUENCIA.INFLUENTE, New CandidaturasController().getCandidaturaByID(cab.Id).LinhasCandidatura.Single().SitInfluenciaMoradaAluno)
    End Sub

End Class
