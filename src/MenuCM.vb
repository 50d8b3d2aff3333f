' Hosts a three-tab browser of enrolment candidacies: new candidates, students who leave and
' students who continue, each a child control created once and reused. PopulateForm must run
' first; it stores the session context, fills the year combo, builds the children and docks them
' into their tabs. The year combo then reloads or clears all children, while the search box and
' the offer combo send the same filter to them. The options combo works as a command menu that
' opens dialogs or builds reports from the merged candidacy list. The chosen report is kept in a
' field so that its PodesImprimir event can send the finished file.
Imports Gizmox.WebGUI
Imports Gizmox.WebGUI.Forms
Imports Gizmox.WebGUI.Common
Imports System.Data.SqlClient
Imports InovarDal
Imports ManageExcel
Imports System.Linq

Imports System.Web.HttpContext
Imports InovarMais.Core.Web
Imports InovarSisoDal.CentralCandidaturas
Imports InovarMais.Core.Extensions
Imports InovarAlunos.Commons

Public Class MenuCM
    Inherits InovarMais.Core.Web.UserControlBase

    Private anoLetivoAtual As Integer
    ''' <summary>
    ''' Created only on the first PopulateForm and kept for later calls, so their loaded data
    ''' survives until this control is disposed.
    ''' </summary>
    Private ctrlCandidatos As MunicipiosCentralMatriculas
    Private ctrlQueSaem As MenuAlunosQueSaem
    Private ctrlQueContinuam As MenuAlunosQueContinuam


    ''' <summary>
    ''' Offers left after preencheOfertas keeps only the group's schools; the offer combo handler
    ''' uses it to map the selected value back to a school and course.
    ''' </summary>
    Private listaOfertas As List(Of Municipio.EscolaECursoParaCombo)
    ''' <summary>
    ''' Used as both value and display of the first offer row; selecting it sends empty school and
    ''' course to the filters.
    ''' </summary>
    Private defaultValueForOfertas As String = "<Todas as ofertas>"
    ''' <summary>
    ''' Placeholder text kept in txtFiltro while it is empty; CallFiltragem treats it as an empty
    ''' search.
    ''' </summary>
    Private Const marcaAguaPesquisa As String = "Procurar por nome, processo ou N.º ID (se vários itens, separar por espaço)"

    Private controllerFicheiros As FicheirosCandidaturaController
    ''' <summary>
    ''' A ideia aqui era evitar todos os refreshes que o Visual WebGUI faz aos objectos servidos contra cada form, 
    ''' uma vez que este objecto é usado como um browser, multiplos objectos podem ser carregados sem PostBacks ao server
    ''' Isso não é assim, apesar de tudo obriga a toda a rotina de reloader no Visual WebGUI sempre que se reverte ao Forms reais.
    ''' </summary>
    Private needRefresh As Boolean = True
    ''' <summary>
    ''' Setting True lets the next PopulateForm rebuild the form; otherwise PopulateForm returns at
    ''' once.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public WriteOnly Property _NeedRefresh() As Boolean
        Set
            needRefresh = Value
        End Set
    End Property

    ''' <summary>
    ''' The arguments go into SessionHelper before anything else runs; the AnoLetivo argument is
    ''' later replaced by the central school year, so the caller's value only reaches the session.
    ''' </summary>
    Public Sub PopulateForm(ByVal IdEscola As Integer, ByVal CodigoMunicipio As Integer, _
                            ByVal AnoLetivo As Integer, ByVal CodigoAgrupamento As Integer, Inovar As Boolean, Username As String)
        If Not needRefresh Then Return
        SessionHelper.IdEscola = IdEscola
        SessionHelper.CodigoMunicipio = CodigoMunicipio
        SessionHelper.AnoLetivo = AnoLetivo
        SessionHelper.CodigoAgrupamento = CodigoAgrupamento
        SessionHelper.Inovar = Inovar
        SessionHelper.Username = Username

        ' Stays disabled until a real year is chosen; cmbAno_SelectedValueChanged enables it for
        ' any index other than 0.
        Me.PAFuncionalidades.Enabled = False
        ' Index 0 is ignored by cmbOpcoes_SelectedValueChanged, so this resets the menu without
        ' running a command.
        cmbOpcoes.SelectedIndex = 0
        SharedFunctions.ForceRefresh()
        controllerFicheiros = New FicheirosCandidaturaController
        ' The link shows only when documents exist; lblDocs_LinkClicked reuses this same
        ' controller.
        lblDocs.Visible = controllerFicheiros.TemDocumentosDisponiveis

        AnoLetivo = SharedFunctions.GetAnoLetivoCentral()

        ' Must run before the children are built so that cmbAno.SelectedValue and its text are set
        ' when passed to Populate; the year handler it triggers finds the children still Nothing
        ' and skips them.
        preencheAnos()

        If ctrlCandidatos Is Nothing Then
            ctrlCandidatos = New MunicipiosCentralMatriculas() With {
            .Dock = DockStyle.Fill}
            ' preencheOfertas is given as a callback, so the candidates control fills the offer
            ' combo when a year is chosen.
            ctrlCandidatos.Populate(AnoLetivo, cmbAno.SelectedValue, cmbAno.GetItemText(cmbAno.SelectedItem), AddressOf preencheOfertas)
        End If
        If ctrlQueSaem Is Nothing Then
            ctrlQueSaem = New MenuAlunosQueSaem() With {
                    .Dock = DockStyle.Fill}
            ctrlQueSaem.Populate(cmbAno.SelectedValue)
        End If

        If ctrlQueContinuam Is Nothing Then
            ctrlQueContinuam = New MenuAlunosQueContinuam() With {
                .Dock = DockStyle.Fill}
            ctrlQueContinuam.Populate(cmbAno.SelectedValue)
        End If

        ' Each tab is cleared first, so it holds exactly one child even when PopulateForm runs
        ' again.
        TabCandidatos.Controls.Clear()
        TabCandidatos.Controls.Add(ctrlCandidatos)

        tabAlunoSaida.Controls.Clear()
        tabAlunoSaida.Controls.Add(ctrlQueSaem)

        tabAlunosContinuacao.Controls.Clear()
        tabAlunosContinuacao.Controls.Add(ctrlQueContinuam)
        ' Later calls now do nothing until _NeedRefresh is set True.
        needRefresh = False
    End Sub

  
    ''' <summary>
    ''' É chamada aquando da selecção de um novo ano
    ''' </summary>
    Private Sub preencheOfertas(ByVal lOfertas As List(Of Municipio.EscolaECursoParaCombo))
        ' RemoveAll changes the list passed in, dropping any offer whose school name is not among
        ' GetEscolas(True).
        Dim nomesDasEscolasDoAgrupamento As IEnumerable(Of String) = NegocioEstatico.GetEscolas(True).[Select](Function(x) x.NomeEscola)

        lOfertas.RemoveAll(Function(x) Not nomesDasEscolasDoAgrupamento.Contains(x.Escola))
        listaOfertas = lOfertas

        Dim listaDeOfertasParaCombo As New DataTable
        ' Two string columns: the value is the full "school - course" key, the display is a
        ' shortened form.
        listaDeOfertasParaCombo.SetStructure(Of String, String)()
        listaDeOfertasParaCombo.Rows.Add(defaultValueForOfertas, defaultValueForOfertas)
        
        ' The handler is detached while rebinding so that SetDataSource and the reset to index 0
        ' start no filtering; it is attached again afterwards.
        RemoveHandler cmbOfertas.SelectedValueChanged, AddressOf cmbOfertas_SelectedValueChanged
        ' For school "Escola A" and course "Curso B" the value is "Escola A - Curso B", the same
        ' key cmbOfertas_SelectedValueChanged rebuilds to find the offer.
        listaOfertas.ForEach(Sub(x) listaDeOfertasParaCombo.Rows.Add(x.Escola & " - " & x.Curso, _
                                                ReduzNomeEscolaMunicipio(x.Escola, NegocioEstatico.GetNomeMunicipio) & " - " & ReduzNomeCursoMunicipio(x.Curso)))

        cmbOfertas.SetDataSource(listaDeOfertasParaCombo)
        cmbOfertas.SelectedIndex = 0
        AddHandler cmbOfertas.SelectedValueChanged, AddressOf cmbOfertas_SelectedValueChanged

    End Sub

    Private Sub cmbOfertas_SelectedValueChanged(sender As Object, e As EventArgs)
        Dim ofertaSelecionada As String = cmbOfertas.SelectedValue
        Dim agrOuEscola As String = ""
        Dim curso As String = ""
        ' If the default row is chosen or no offer matches the key, both strings stay empty and
        ' the filters are cleared.
        If ofertaSelecionada <> defaultValueForOfertas Then
            Dim x As Municipio.EscolaECursoParaCombo = listaOfertas.FirstOrDefault(Function(z) z.Escola & " - " & z.Curso = ofertaSelecionada)
            If x IsNot Nothing Then
                agrOuEscola = x.Escola
                curso = x.Curso
            End If
        End If
        ' Only the candidates and continuing tabs are filtered by offer; the leaving tab is left
        ' as it is.
        ctrlCandidatos.FiltraOferta(agrOuEscola, curso)
        ctrlQueContinuam.Filtra(agrOuEscola, curso)
    End Sub

    Private Sub preencheAnos()
        ' Item1 is the combo value and Item2 the text; index 0 acts as the "select option" entry
        ' that clears the menus.
        Dim l As List(Of Tuple(Of Integer, String)) = CentralCandidaturasService.AnosCurricularesV2
        cmbAno.DisplayMember = "Item2"
        cmbAno.ValueMember = "Item1"
        cmbAno.DataSource = l
        cmbAno.SelectedIndex = 0
    End Sub

    Private Sub cmbAno_SelectedValueChanged(sender As Object, e As EventArgs) Handles cmbAno.SelectedValueChanged
        ' Index 0 disables the functions panel and clears every child; any other index reloads
        ' them for that year.
        PAFuncionalidades.Enabled = Not cmbAno.SelectedIndex = 0
        If cmbAno.SelectedIndex = 0 Then
            LimpaMenus()
        Else
            PreencheMenus()

            ' After each reload to a real year, pending complaints are shown in a modal dialog, so
            ' the dialog appears again on every such year change.
            Dim controller As New ReclamacaoController
            If Not controller.Reclamacoes Is Nothing AndAlso controller.Reclamacoes.Any Then
                Using br As New JReclamacao()
                    br.PopulateForm(controller)
                    br.ShowDialog()
                End Using
            End If
        End If
    End Sub

    ''' <summary>
    ''' Limpa menus, sempre que estiver selecionado o afixá "selecionar opção" no combo de anos
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub LimpaMenus()
        If ctrlCandidatos IsNot Nothing Then ctrlCandidatos.Clear()

        If ctrlQueSaem IsNot Nothing Then ctrlQueSaem.Clear()

        If ctrlQueContinuam IsNot Nothing Then ctrlQueContinuam.Clear()
    End Sub

    Private Sub PreencheMenus()
        ' Each existing child gets the year value; the candidates control also gets the year's
        ' display text.
        If ctrlCandidatos IsNot Nothing Then ctrlCandidatos.cmbAno_SelectedValueChanged(cmbAno.SelectedValue, cmbAno.GetItemText(cmbAno.SelectedItem))

        If ctrlQueSaem IsNot Nothing Then ctrlQueSaem.CmbAno_SelectedValueChanged(cmbAno.SelectedValue)

        If ctrlQueContinuam IsNot Nothing Then ctrlQueContinuam.cmbAno_SelectedValueChanged(cmbAno.SelectedValue)
    End Sub

    ''' <summary>
    ''' Disposes each child this control created.
    ''' </summary>
    Private Sub MenuCM_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        If ctrlCandidatos IsNot Nothing Then ctrlCandidatos.Dispose()
        If ctrlQueSaem IsNot Nothing Then ctrlQueSaem.Dispose()
        If ctrlQueContinuam IsNot Nothing Then ctrlQueContinuam.Dispose()
    End Sub

    Private Sub btnFiltro_Click(sender As Object, e As EventArgs) Handles btnFiltro.Click
        CallFiltragem()
    End Sub

    Private Sub txtFiltro_Enter(sender As Object, e As EventArgs) Handles txtFiltro.Enter
        ' Clears the placeholder so the user types into an empty box; txtFiltro_Leave puts it back
        ' if the box is left empty.
        If txtFiltro.Text = marcaAguaPesquisa Then txtFiltro.Text = ""
        txtFiltro.Focus()
    End Sub

    Private Sub txtFiltro_EnterKeyDown(objSender As Object, objArgs As KeyEventArgs) Handles txtFiltro.EnterKeyDown
        CallFiltragem()
    End Sub

    Private Sub CallFiltragem()
        ' The placeholder check uses the raw text, so a box showing the placeholder sends an empty
        ' search; otherwise the accent-free text goes to every child.
        Dim toSearch As String = StripAccents(txtFiltro.Text)
        If txtFiltro.Text = marcaAguaPesquisa Then toSearch = ""
        If ctrlCandidatos IsNot Nothing Then ctrlCandidatos.btnFiltro_Click(toSearch)

        If ctrlQueSaem IsNot Nothing Then ctrlQueSaem.btnFiltro_Click(toSearch)

        If ctrlQueContinuam IsNot Nothing Then ctrlQueContinuam.btnFiltro_Click(toSearch)
    End Sub

    Private Sub CallLimpeza()
        ' The placeholder is not restored here; txtFiltro_Leave does that when focus leaves an
        ' empty box.
        txtFiltro.Text = ""
        If ctrlCandidatos IsNot Nothing Then ctrlCandidatos.btnLimpar_Click()

        If ctrlQueSaem IsNot Nothing Then ctrlQueSaem.btnLimpar_Click()

        If ctrlQueContinuam IsNot Nothing Then ctrlQueContinuam.btnLimpar_Click()
    End Sub

    Private Sub btnLimpar_Click(sender As Object, e As EventArgs) Handles btnLimpar.Click
        CallLimpeza()
    End Sub

    ''' <summary>
    ''' Pede os registos no Sistema, ao invès de os ter em FMP
    ''' Por enquanto alimenta apenas as candidaturas abertas. 
    ''' Para propriamente validar contra fechados, incompletos, teremos de ler todos os items por ano, e comparar um a um
    ''' Uma opção seria cruzar ambos para confirmar.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetListaCandidaturas() As List(Of CandidaturaCab)
        ' Starts from the candidates tab and then adds each continuing entry unless an entry with
        ' the same ID number and school year already has a line in one of its curricular years.
        Dim r As New List(Of CandidaturaCab)

        If ctrlCandidatos IsNot Nothing Then
            r.AddRange(ctrlCandidatos.GetCandidaturasCarregadas)
        End If

        If ctrlQueContinuam IsNot Nothing Then
            Dim l As List(Of CandidaturaCab) = ctrlQueContinuam.GetCandidaturasCarregadas
            For Each cc As CandidaturaCab In l
                ' For example, a continuing entry with lines in years 5 and 7 is skipped if an
                ' entry for the same ID and year has a line in year 7, and added if it only has
                ' year 6.
                Dim anosCurriculares As Integer() = cc.LinhasCandidatura.Select(Function(x) x.AnoCurricular).ToArray
                Dim r2 = From p As CandidaturaCab In r
                         Where p.NumeroDeIdentificacao = cc.NumeroDeIdentificacao And p.AnoLetivo = cc.AnoLetivo _
                              AndAlso p.LinhasCandidatura.Any(Function(an) an.AnoCurricular.IsIn(anosCurriculares))

                ' r grows inside the loop, so a later continuing entry is also checked against
                ' earlier ones already added.
                If Not r2.Any Then
                    r.Add(cc)
                End If
            Next
        End If

        Return r
    End Function

    Private Sub cmbOpcoes_SelectedValueChanged(sender As Object, e As EventArgs) Handles cmbOpcoes.SelectedValueChanged
        ' Index 0 is the resting entry; indexes 1 to 9 each run one command.
        If cmbOpcoes.SelectedIndex <= 0 Then Exit Sub

        If cmbOpcoes.SelectedIndex = 1 Then
            ImportarCandidaturas()
        ElseIf cmbOpcoes.SelectedIndex = 2 Then
            MostrarReclamacoes()
        ElseIf cmbOpcoes.SelectedIndex = 3 Then
            ListaRedutores()
        ElseIf cmbOpcoes.SelectedIndex = 4 Then
            ListaCandidatos()
        ElseIf cmbOpcoes.SelectedIndex = 5 Then
            ListaIntermunicipais()
        ElseIf cmbOpcoes.SelectedIndex = 6 Then
            ComparadorDeCandidaturas()
        ElseIf cmbOpcoes.SelectedIndex = 7 Then
            ChamaMudadorDeEscola()
        ElseIf cmbOpcoes.SelectedIndex = 8 Then
            NovaCandidatura()
        ElseIf cmbOpcoes.SelectedIndex = 9 Then
            AbreRepetentes()
        End If

        ' The index is reset with the handler detached, so the reset does not run this method
        ' again and the same command can be picked twice in a row.
        RemoveHandler cmbOpcoes.SelectedValueChanged, AddressOf cmbOpcoes_SelectedValueChanged
        cmbOpcoes.SelectedIndex = 0
        AddHandler cmbOpcoes.SelectedValueChanged, AddressOf cmbOpcoes_SelectedValueChanged
    End Sub

    Private Sub AbreRepetentes()
        ' Using disposes the dialog once the modal window closes.
        Using form As New JGerarCandidaturasRepetentes()
            form.Populate(cmbAno.SelectedValue)
            form.ShowDialog()
        End Using
    End Sub
    Private Sub NovaCandidatura()
        'se central a permitir inscrições, abre janela para criar nova candidatura
        If ctrlCandidatos.GetSeCentralPermiteEnvio = False Then
            Exit Sub
        End If
        Dim f As New JAddCandidatura()
        f.Populate(cmbAno.SelectedValue)
        ' When the dialog reports new candidacies, PreencheMenus reloads every child for the
        ' current year.
        AddHandler f.AtualizaCandidaturas, AddressOf PreencheMenus
        f.ShowDialog()
    End Sub
    Private Sub ChamaMudadorDeEscola()
        ' Only the candidates and continuing tabs offer a school change; on the leaving tab
        ' nothing happens.
        If TabControl1.SelectedItem.Name = TabCandidatos.Name Then
            ctrlCandidatos.AbreMudancaDeEscola()
        ElseIf TabControl1.SelectedItem.Name = tabAlunosContinuacao.Name Then
            ctrlQueContinuam.AbreMudancaDeEscola()
        End If
    End Sub

    Private Sub ImportarCandidaturas()
        If ctrlCandidatos Is Nothing Then Exit Sub
        ' A value of 0 or less is the placeholder year.
        If CInt(cmbAno.SelectedValue) <= 0 Then
            EnsinoBasico.MyMsg.W("Tem de selecionar um ano curricular")
            Exit Sub
        End If
        If ctrlCandidatos.GetSeCentralPermiteEnvio = False Then
            EnsinoBasico.MyMsg.W("A central municipal não está a permitir o envio de novas candidaturas ")
            Exit Sub
        End If

        Dim fr As New frmImportarCandidaturasPortalEscolas()
        ' The children are reloaded when candidacies are imported, and on close RefreshAfterImport
        ' runs the year handler again, which reloads them and may show complaints.
        AddHandler fr.CandidaturasImportadas, AddressOf PreencheMenus

        fr.AnoCurricular = cmbAno.SelectedValue
        fr.AnoCurricularDescricao = cmbAno.GetItemText(cmbAno.SelectedItem)
        ' The import form gets the merged list of candidacies already loaded, so it can compare
        ' against them.
        fr.candidaturasNoSistema = GetListaCandidaturas()
        AddHandler fr.FormClosed, AddressOf RefreshAfterImport
        fr.ShowDialog()

    End Sub

    Private Sub RefreshAfterImport(sender As Object, e As FormClosedEventArgs)
        Me.cmbAno_SelectedValueChanged(cmbAno, Nothing)
    End Sub

    Private Sub MostrarReclamacoes()
        Dim f As New JReclamacao()
        f.PopulateForm()
        f.ShowDialog()
    End Sub

    Private Sub ListaRedutores()
        ' Keeps only class-reducing candidates that are not excluded from ranking; ToList never
        ' gives Nothing, so an empty result gives the warning.
        Dim l As List(Of CandidaturaCab) = GetListaCandidaturas().Where(Function(x) x.NeeReduzTurma And x.ExcluidaDaSeriacao = False).ToList
        If l Is Nothing OrElse l.Count = 0 Then
            EnsinoBasico.MyMsg.W("Não existem candidatos redutores para imprimir")
            Exit Sub
        End If

        ' Kept in a field so Ficheirolr can read the finished file when PodesImprimir is raised.
        listagemRedutores = New EnsinoBasico.MLR(l, SharedFunctions.GetCodAgrupamento(), cmbAno.GetItemText(cmbAno.SelectedItem))
        listagemRedutores.Print(False)
        AddHandler listagemRedutores.PodesImprimir, AddressOf Ficheirolr

    End Sub


    Private Sub Ficheirolr()
        ' Sends the report bytes under a fixed base name plus the report's extension and file
        ' type.
        SendFile(listagemRedutores.PDF, "ListaDeCandidatosRedutores" + listagemRedutores.Extensao, listagemRedutores.tipoFicheiro)
    End Sub

    Private Sub ListaCandidatos()
        Dim fr As New JOpcoesListagemCandidatos()
        fr.Populate(AddressOf PrintListaCandidatos)
        fr.ShowDialog()
    End Sub

    Private Sub PrintListaCandidatos(ByVal doPortal As Boolean, ByVal deContinuacao As Boolean, ByVal de1Opcao As Boolean, _
                                     ByVal excluirTardia As Boolean, ByVal incluirColunaTardia As Boolean)
        ' DeepClone keeps the removals below from changing the candidacies held by the children;
        ' lines from other curricular years are dropped first.
        Dim l As List(Of CandidaturaCab) = GetListaCandidaturas().DeepClone()
        l.ForEach(Sub(x)
                      x.LinhasCandidatura.RemoveAll(Function(f) f.AnoCurricular <> CInt(cmbAno.SelectedValue))
                  End Sub)

        ' With both doPortal and deContinuacao False, the two removals together empty the list and
        ' the warning is shown.
        If doPortal = False Then l.RemoveAll(Function(x) x.ImportadaDoPortal)
        If deContinuacao = False Then l.RemoveAll(Function(x) x.ImportadaDoPortal = False)
        If de1Opcao Then
            ' Keeps only first-preference lines in each candidacy.
            l.ForEach(Sub(x) x.LinhasCandidatura.RemoveAll(Function(f) f.OrdemPreferencia <> 1))
        End If
        If excluirTardia Then l.RemoveAll(Function(x) x.CandidaturaTardia)

        If l Is Nothing OrElse l.Any = False Then
            EnsinoBasico.MyMsg.W("Não existem candidatos para imprimir")
            Exit Sub
        End If

        ' incluirColunaTardia only decides whether the report has the late-application column;
        ' excluirTardia already filtered the rows.
        listagemCandidatos = New EnsinoBasico.MLC(l, SharedFunctions.GetCodAgrupamento(), cmbAno.GetItemText(cmbAno.SelectedItem), incluirColunaTardia)
        listagemCandidatos.Print(False)
        AddHandler listagemCandidatos.PodesImprimir, AddressOf Ficheirolc
    End Sub

    Private Sub Ficheirolc()
        SendFile(listagemCandidatos.PDF, "ListaDeCandidatos" + listagemCandidatos.Extensao, listagemCandidatos.tipoFicheiro)
    End Sub

    Private Sub ListaIntermunicipais()
        ' The warning appears only when both the incoming and the outgoing lists are Nothing or
        ' empty; one non-empty list is enough to print.
        Dim x As New CandidaturasInterMunicipaisController(GetListaCandidaturas(), SharedFunctions.GetCodMunicipio(), SharedFunctions.GetCodAgrupamento())
        If x.CandidaturasDeFora Is Nothing OrElse x.CandidaturasDeFora.Count = 0 Then
            If x.CandidaturasParaFora Is Nothing OrElse x.CandidaturasParaFora.Count = 0 Then
                EnsinoBasico.MyMsg.W("Não existem candidatos noutros municípios para listar.")
                Exit Sub
            End If
        End If
        listagemIntermunicipais = New MLIM(x)
        listagemIntermunicipais.Print(False)
        AddHandler listagemIntermunicipais.PodesImprimir, AddressOf FicheiroInter

    End Sub


    Private Sub FicheiroInter()
        SendFile(listagemIntermunicipais.PDF, "ListaDeCandidatosNoutrosMunicipios" + listagemIntermunicipais.Extensao, listagemIntermunicipais.tipoFicheiro)
    End Sub

    Private Sub ComparadorDeCandidaturas()
        Dim f As New JSeleccaoDeCandidaturasComparacao()
        f.Populate(cmbAno.SelectedValue)
        f.ShowDialog()
    End Sub

    Private Sub txtFiltro_Leave(sender As Object, e As EventArgs) Handles txtFiltro.Leave
        If txtFiltro.Text = "" Then txtFiltro.Text = marcaAguaPesquisa
    End Sub

    Private Sub lblDocs_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lblDocs.LinkClicked
        Dim d As New JDocumentos()
        ' Uses the controller created in the last PopulateForm.
        d.Populate(controllerFicheiros)
        d.ShowDialog()
    End Sub

    ''' <summary>
    ''' The report objects live at class level because their send handlers run later, when each
    ''' report raises PodesImprimir.
    ''' </summary>
    Dim listagemRedutores As EnsinoBasico.MLR
    Dim listagemCandidatos As EnsinoBasico.MLC
    Dim listagemIntermunicipais As MLIM

End Class
