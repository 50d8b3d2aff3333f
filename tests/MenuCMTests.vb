Imports CentralMatriculas
Imports InovarSisoDal.CentralCandidaturas

' The program's window: Form1 starts MenuCM (group 172250, municipality 1105);
' the year's three tabs, the search across them and the offer filter.
Public Class MenuCMTests

    ''' <summary>
    ''' NoMenu refills MenuCM only for a group other than this one.
    ''' </summary>
    Private Const DoForm1 As Integer = 172250
    Private Const Ano As Integer = 1
    ''' <summary>
    ''' The constructor runs for each test, but this shared flag lets the applications be sent only
    ''' the first time.
    ''' </summary>
    Private Shared enviadas As Boolean

    ''' <summary>
    ''' Form1 shown as the program starts and acao worked in its MenuCM; for another group MenuCM is
    ''' filled again for it (as _NeedRefresh allows); with a year, that year is chosen first.
    ''' </summary>
    Friend Shared Sub NoMenu(acao As Action(Of MenuCM), Optional agrupamento As Integer = DoForm1, Optional anoCurricular As Integer = 0)
        ' Using disposes Form1 even when acao fails.
        Using f As New Form1
            f.Show()
            ' Form1 must hold exactly one MenuCM.
            Dim m = f.Controls.OfType(Of MenuCM)().Single()
            If agrupamento <> DoForm1 Then
                ' _NeedRefresh is set before PopulateForm, as the summary says it allows the
                ' refill.
                m._NeedRefresh = True
                m.PopulateForm(1, Municipio, AnoLetivoCentral, agrupamento, False, "teste")
            End If
            ' The year is chosen before acao runs, so acao sees the tabs already filled.
            If anoCurricular > 0 Then EscolheAno(m, anoCurricular)
            Try
                acao(m)
            Finally
                ' Finally closes messages even when an assertion fails, so the next test does not
                ' start with one open.
                FechaMensagens()
            End Try
        End Using
    End Sub

    ''' <summary>Chooses the year; the complaints dialog it opens when there are complaints goes to reclamacoes (or is closed).</summary>
    Friend Shared Sub EscolheAno(m As MenuCM, anoCurricular As Integer, Optional reclamacoes As Action(Of JReclamacao) = Nothing)
        ' With no callback and no complaints, no dialog would open for NoDialogo to catch, so the
        ' combo is set directly. Otherwise the dialog is handled, and by default it is closed.
        If reclamacoes Is Nothing AndAlso Not New ReclamacaoController().Reclamacoes.Any() Then
            m.cmbAno.SelectedValue = anoCurricular
        Else
            NoDialogo(Of JReclamacao)(Sub() m.cmbAno.SelectedValue = anoCurricular, If(reclamacoes, Sub(d As JReclamacao) d.Close()))
        End If
    End Sub

    Friend Shared Function Candidatos(m As MenuCM) As MunicipiosCentralMatriculas
        Return m.TabCandidatos.Controls.OfType(Of MunicipiosCentralMatriculas)().Single()
    End Function

    ''' <summary>The names in each tab (candidates, continuation, departing) among the given ones.</summary>
    Private Shared Function Nomes(m As MenuCM, ParamArray nossos As String()) As String()
        Dim grelhas = {Candidatos(m).dgMatriculas, m.tabAlunosContinuacao.Controls.OfType(Of MenuAlunosQueContinuam)().Single().DG, m.tabAlunoSaida.Controls.OfType(Of MenuAlunosQueSaem)().Single().DG}
        ' The candidates grid has the name in column 1, and the other two grids have it in column
        ' 0. Keeping only the given names keeps other tests' rows out. Each tab gives a
        ' comma-joined string, or "" when none match, for example {"", "", "Eva Sai"}.
        Return grelhas.Select(Function(g) String.Join(",", g.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells(If(g Is grelhas(0), 1, 0)).Value)).Where(Function(n) nossos.Contains(n)))).ToArray()
    End Function

    Public Sub New()
        Sessao(DoForm1)
        Insere("Escolas_MISI", "Cod_Escola", 1251, "Nome", "EB do Cedro", "Agrup_Id", DoForm1)
        Insere("Escolas_MISI", "Cod_Escola", 1252, "Nome", "EB do Pinho", "Agrup_Id", DoForm1)
        Insere("D_EscolasAgrupamento", "PK_EscolaAgrupamento", 251, "CodigoEscolaMISI", 1251, "NomeEscola", "EB do Cedro", "Activa", True)
        Insere("D_EscolasAgrupamento", "PK_EscolaAgrupamento", 252, "CodigoEscolaMISI", 1252, "NomeEscola", "EB do Pinho", "Activa", True)
        Insere("CentralCursos", "Codigo", 2, "Nome", "Pré-Escolar", "AnoCurricularInicial", 1, "AnoCurricularFinal", 4)
        Insere("M_Turma", "PK_Turma", 251, "FK_Escola", 251, "AnoLectivo", AnoLetivoCentral, "Designacao", "A")
        ' Ana continues in the group; Eva applies to another group.
        For Each a In {Tuple.Create(1, "Ana Cedro"), Tuple.Create(2, "Eva Sai")}
            ' NFiscal 791250001 and 791250002 equal the document numbers sent for Ana and Eva
            ' below.
            Insere("I_IdentAluno", "PK_IdentAluno", 250 + a.Item1, "NumeroProcesso", 2500 + a.Item1, "Nome", a.Item2, "Id_TipoDocIdent", 2, "OutroDocIdent", CStr(791250000 + a.Item1), "NFiscal", 791250000 + a.Item1)
            Insere("M_Matricula", "PK_Matricula", 250 + a.Item1, "FK_Aluno", 250 + a.Item1, "FK_Turma", 251, "FK_SituacaoDaMatricula", 1, "FK_Nivel", 0)
        Next
        ' The database rows above are inserted on every run, but the central applications are sent
        ' only once.
        If enviadas Then Return
        enviadas = True
        Dim lia = Candidatura("CC 12510001", "Lia Cedro", Oferta(1251))
        Dim rui = Candidatura("CC 12520001", "Rui Pinho", Oferta(1252))
        lia.ImportadaDoPortal = True
        rui.ImportadaDoPortal = True
        lia.IdMatriculaDoPortal = "P-2511"
        rui.IdMatriculaDoPortal = "P-2521"
        ' Eva's only line is in group 179250, which puts her in the departing tab.
        Envia(lia, rui, Candidatura("791250001", "Ana Cedro", Oferta(1251)), Candidatura("791250002", "Eva Sai", Linha(179250, 4001, Ano)))
    End Sub

    Private Shared Function Oferta(escola As Integer) As CandidaturaLinha
        ' Year 1 with course 2 makes the offers "EB do Cedro - Pré-Escolar" and "EB do Pinho -
        ' Pré-Escolar".
        Dim l = Linha(DoForm1, escola, Ano)
        l.CodigoCurso = 2
        Return l
    End Function

    <Fact>
    Public Sub ArrancaComOsTresSeparadores()
        NoMenu(Sub(m)
                   Assert.True(m.Visible)
                   ' OrderBy on a Boolean puts False first, so TabCandidatos and then
                   ' tabAlunosContinuacao lead whatever the tab order is.
                   Assert.Equal({"TabCandidatos", "tabAlunosContinuacao", "tabAlunoSaida"}, m.TabControl1.TabPages.Cast(Of TabPage).Select(Function(t) t.Name).OrderBy(Function(n) n <> "TabCandidatos").ThenBy(Function(n) n <> "tabAlunosContinuacao"))
                   Assert.Equal("<Ano curricular>", m.cmbAno.Text)
                   ' The functions panel stays disabled until a year is chosen.
                   Assert.False(m.PAFuncionalidades.Enabled)
               End Sub)
    End Sub

    <Fact>
    Public Sub OAnoEncheOsSeparadoresEAsOfertas()
        NoMenu(Sub(m)
                   Assert.Equal({"Lia Cedro,Rui Pinho", "Ana Cedro", "Eva Sai"}, Nomes(m, "Lia Cedro", "Rui Pinho", "Ana Cedro", "Eva Sai"))
                   ' The year's import notice as the central has it (CandidaturasControllerTests logs an import of this year).
                   Assert.Equal(New CandidaturasController().getLastImportDate(Ano), Candidatos(m).lblAviso.Text)
                   ' This check keeps the equality above from passing with two empty texts.
                   Assert.NotEqual("", Candidatos(m).lblAviso.Text)
                   Assert.True(m.PAFuncionalidades.Enabled)
                   Dim ofertas = m.cmbOfertas.Items.Cast(Of Object).Select(Function(o) m.cmbOfertas.GetItemText(o)).ToList()
                   Assert.Equal("<Todas as ofertas>", ofertas(0))
                   Assert.Single(ofertas, Function(o) o.Contains("Cedro"))
                   Assert.Single(ofertas, Function(o) o.Contains("Pinho"))
               End Sub, anoCurricular:=Ano)
    End Sub

    <Fact>
    Public Sub PesquisaNosTresSeparadoresELimpa()
        Dim todos = {"Lia Cedro,Rui Pinho", "Ana Cedro", "Eva Sai"}
        NoMenu(Sub(m)
                   Dim nossos = {"Lia Cedro", "Rui Pinho", "Ana Cedro", "Eva Sai"}
                   m.txtFiltro.Text = "cedro"
                   m.btnFiltro.PerformClick()
                   ' Eva's name has no "cedro", yet she stays. Her row's school is EB do Cedro,
                   ' and the assertion expects the search to match that too.
                   Assert.Equal({"Lia Cedro", "Ana Cedro", "Eva Sai"}, Nomes(m, nossos))
                   ' "Filtrar" with the watermark showing is no search.
                   m.txtFiltro.Text = "Procurar por nome, processo ou N.º ID (se vários itens, separar por espaço)"
                   ' The watermark text counts as an empty search, so every name comes back.
                   m.btnFiltro.PerformClick()
                   Assert.Equal(todos, Nomes(m, nossos))
                   m.txtFiltro.Text = "sai"
                   m.btnFiltro.PerformClick()
                   Assert.Equal({"", "", "Eva Sai"}, Nomes(m, nossos))
                   m.btnLimpar.PerformClick()
                   Assert.Equal(todos, Nomes(m, nossos))
                   ' Limpar also empties the search box.
                   Assert.Equal("", m.txtFiltro.Text)
               End Sub, anoCurricular:=Ano)
    End Sub

    <Fact>
    Public Sub AOfertaEscolhidaFiltraCandidatosEContinuacao()
        NoMenu(Sub(m)
                   ' Choosing the Cedro offer hides Rui Pinho, whose school is EB do Pinho. Eva
                   ' stays, since the departing tab is not filtered by offer.
                   m.cmbOfertas.SelectedValue = "EB do Cedro - Pré-Escolar"
                   Assert.Equal({"Lia Cedro", "Ana Cedro", "Eva Sai"}, Nomes(m, "Lia Cedro", "Rui Pinho", "Ana Cedro", "Eva Sai"))
                   m.cmbOfertas.SelectedIndex = 0
                   ' Index 0, "<Todas as ofertas>", brings both candidates back.
                   Assert.Equal("Lia Cedro,Rui Pinho", Nomes(m, "Lia Cedro", "Rui Pinho")(0))
               End Sub, anoCurricular:=Ano)
    End Sub

End Class
