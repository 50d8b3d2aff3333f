' Shows a municipality's enrolment applications for one school year in a grid, where the user can
' filter, open, edit and export them to Excel. Populate stores the year and an offers callback,
' then sets the permission flags and the filter combo. cmbAno_SelectedValueChanged loads the
' year's applications into lCandidaturas, redraws the grid and hands the distinct school/course
' offers to the callback. Each full redraw goes through PreencheGrelha, which filters a deep copy,
' so filtering does not narrow the loaded list. Edits made in the application form come back
' through AtualizaCandidatura, which replaces the list entry and updates the edited row in place.
Imports InovarServices
Imports InovarMais.Core.Extensions
Imports InovarMais.Core.Web
Imports InovarSisoDal.CentralCandidaturas
Imports System.Linq
Imports System.Drawing
Imports InovarMais.Core.Shared
Imports InovarAlunos.EmbeddedResources
Imports EnsinoBasico

Public Class MunicipiosCentralMatriculas
    Inherits UserControlBase
    Implements IConfigureAccess

    Public ReadOnly Property Grupo As String Implements IConfigureAccess.Grupo
        Get
            Return "Área Gestão - Municípios"
        End Get
    End Property

    Public ReadOnly Property NomeDescritivo As String Implements IConfigureAccess.NomeDescritivo
        Get
            Return "Central de Matriculas"
        End Get
    End Property

    ''' <summary>
    ''' Edit permission for the selected year, refreshed by MudaEstadoButoesCriarImportar and passed
    ''' to the application form opened from the grid.
    ''' </summary>
    Private CentralPermiteEdicao As Boolean
    ''' <summary>
    ''' Send permission for the selected year, refreshed alongside CentralPermiteEdicao and read
    ''' through GetSeCentralPermiteEnvio.
    ''' </summary>
    Private centralPermiteEnvio As Boolean

    ''' <summary>
    ''' Holds one row object for each application loaded for the current year. PreencheGrelha
    ''' filters a copy of this list, while AtualizaCandidatura and ApagarCandidatura replace or
    ''' remove entries in it directly.
    ''' </summary>
    Private lCandidaturas As List(Of DGRowObject) = New List(Of DGRowObject)()

    ''' <summary>
    ''' Returns the application behind every loaded row, including rows hidden by the current
    ''' filters.
    ''' </summary>
    Public Function GetCandidaturasCarregadas() As List(Of CandidaturaCab)
        Return lCandidaturas.Select(Function(x) x.OriginalObject).ToList()
    End Function

    Public Function GetSeCentralPermiteEnvio() As Boolean
        Return centralPermiteEnvio
    End Function

    Private AnoLetivo As Integer
    Private IdAno As Integer
    Private NomeAno As String

    Private candidaturas As CandidaturasController
    Private filtroCurso As String
    Private filtroEscola As String
    Private filtroTexto As String

    ''' <summary>
    ''' Grid index of the row whose edit button was clicked; AtualizaCandidatura recolours or
    ''' removes the row at this index when the form reports a change.
    ''' </summary>
    Private rowIndexEdicao As Integer


    Public Sub Clear()
        dgMatriculas.Clear()
    End Sub
    ''' <summary>
    ''' Set by Populate; GetOfertas hands it the school/course pairs of the loaded year, so Populate
    ''' must run before a year is selected.
    ''' </summary>
    Private actionOfertas As Action(Of List(Of Municipio.EscolaECursoParaCombo))
    Public Sub Populate(anoLetivo As Integer, idAno As Integer, nomeAno As String, preencheOfertasAction As Action(Of List(Of Municipio.EscolaECursoParaCombo)))
        Me.AnoLetivo = anoLetivo
        Me.IdAno = idAno
        Me.NomeAno = nomeAno
        actionOfertas = preencheOfertasAction
        FinishLoad()
    End Sub

    Private Sub FinishLoad()
        ' The new-applications button is shown only when SessionHelper.Inovar is true.
        btnNovasCandidaturas.Visible = SessionHelper.Inovar
        candidaturas = New CandidaturasController()
        MudaEstadoButoesCriarImportar()

        PreencheFiltros()
    End Sub

    Private Sub PreencheFiltros()
        ' The handler is detached while the data source is replaced so binding the items does not
        ' fire a grid redraw, then reattached at the end.
        RemoveHandler cmbFiltros.SelectedValueChanged, AddressOf cmbFiltros_SelectedValueChanged
        Dim dt = New DataTable()
        dt.SetStructure()
        ' Keys 1 to 4 are the cases tested in PreencheGrelha and AtualizaCandidatura; key 0 is the
        ' placeholder and matches no case, so it applies no combo filter.
        dt.Rows.Add(0, "<Filtros>")
        dt.Rows.Add(1, "Mostrar candidaturas por verificar")
        dt.Rows.Add(2, "Mostrar candidaturas com sinalização NEE")
        dt.Rows.Add(3, "Mostrar candidaturas com sinalização de irmãos")
        dt.Rows.Add(4, "Mostrar candidatos com uma só preferência")

        cmbFiltros.SetDataSource(dt, "Key", "Value")
        cmbFiltros.TrySetAutoDropDownWidth()
        AddHandler cmbFiltros.SelectedValueChanged, AddressOf cmbFiltros_SelectedValueChanged
    End Sub

    Private Sub GetOfertas()
        ' Before any year is loaded the callback is not invoked; a year with no applications
        ' hands on an empty offer list.
        If lCandidaturas Is Nothing Then Return
        Dim listaOfertas As List(Of Municipio.EscolaECursoParaCombo) = New List(Of Municipio.EscolaECursoParaCombo)
        ' Distinct compares the anonymous objects by their Key members, so rows with the same
        ' school and course yield one offer. The school is the full name from EscolaDaOferta, not
        ' the shortened grid text, which is what PreencheGrelha compares filtroEscola against.
        Dim ofertas = lCandidaturas.Select(Function(l) New _
                                                      With {Key .NomeEscola = EscolaDaOferta(l), Key .NomeCurso = l.NomeCurso}).Distinct()
        ofertas.ForEach(Sub(x)
                            listaOfertas.Add(New Municipio.EscolaECursoParaCombo _
                                             With {
                                                .Curso = x.NomeCurso,
                                                .Escola = x.NomeEscola
                                             }
                            )
                        End Sub)
        actionOfertas(listaOfertas)
    End Sub

    ''' <summary>The full name of the school of the row's offer: its first line in this group.</summary>
    Private Function EscolaDaOferta(o As DGRowObject) As String
        ' Rows in lCandidaturas were built from a line in this cluster, found with the same
        ' predicate in PreencheGrelhaAno or AtualizaCandidatura, so First finds a match for them.
        Return o.OriginalObject.LinhasCandidatura.First(Function(l) l.CodigoAgrupamento = GetCodAgrupamento()).NomeEscola
    End Function

    Private Sub dgMatriculas_CellClick(sender As Object, e As Gizmox.WebGUI.Forms.DataGridViewCellEventArgs) _
        Handles dgMatriculas.CellClick
        ' Only clicks on the edit column of a data row open a form; header clicks have RowIndex
        ' -1.
        If e.ColumnIndex = dgtEditar.Index AndAlso e.RowIndex >= 0 Then
            rowIndexEdicao = e.RowIndex
            ' A deep copy is pruned for the sibling dialog: each applicant keeps only lines in
            ' this cluster that flag siblings at the school, and the loaded applications are left
            ' untouched.
            Dim todasCandidaturas As List(Of CandidaturaCab) =
                    lCandidaturas.Select(Function(x) x.OriginalObject).ToList().DeepClone()
            todasCandidaturas.ForEach(
                Sub(x)
                    x.LinhasCandidatura.RemoveAll(
                        Function(f) Not f.TemIrmaosNaEscola)
                End Sub)

            todasCandidaturas.ForEach(
                Sub(x)
                    x.LinhasCandidatura.RemoveAll(Function(f) Not f.CodigoAgrupamento = GetCodAgrupamento())
                End Sub)

            ' Applicants left with no lines after both prunings are dropped, e.g. one whose only
            ' sibling-flagged line belongs to another cluster.
            todasCandidaturas.RemoveAll(Function(x) Not x.LinhasCandidatura.Any())

            Dim currentId As Integer
            ' The row's Tag holds the DGRowObject set in PreencheGrelha; the application is then
            ' fetched again from the controller by its Id rather than taken from the loaded list.
            currentId = DirectCast(dgMatriculas.Rows(e.RowIndex).Tag, DGRowObject).OriginalObject.Id
            Dim objecto As CandidaturaCab = candidaturas.getCandidaturaByID(currentId)

            ' An Id that differs from the one requested is treated as a failed lookup and reported
            ' as a communication error.
            If objecto.Id <> currentId Then
                MyMsg.W("Ocorreu um erro a comunicar com a central municipal de candidaturas")
                Return
            End If

            ' A first-year applicant with a single preference for the school attended last year
            ' and a process number above 0 is not opened; the message explains the placement is
            ' guaranteed and already marked as verified.
            If objecto.LinhasCandidatura.Count = 1 AndAlso objecto.LinhasCandidatura.First().AnoCurricular = 1 AndAlso
               objecto.CodigoEscolaAnoAnterior = objecto.LinhasCandidatura.FirstOrDefault().CodigoEscola AndAlso
               objecto.Processo > 0 Then
                MyMsg.W(
                    "Este aluno candidata-se à escola que já frequenta, pelo que a sua colocação é garantida." &
                    Environment.NewLine & "Por essa razão a candidatura foi automaticamente assinalada como verificada.")
                Return
            End If

            ' With filter 3 (siblings) the sibling dialog opens instead, listing the clicked
            ' application first and the pruned others after it; the clicked Id is removed from the
            ' rest so it does not appear twice.
            If CInt(cmbFiltros.SelectedValue) = 3 Then
                Dim lst = New List(Of CandidaturaCab)
                lst.Add(objecto)
                todasCandidaturas.RemoveAll(Function(x) x.Id = objecto.Id)
                lst.AddRange(todasCandidaturas)

                Using frm As New JIrmaosGeral
                    frm.Populate(lst)
                    frm.ShowDialog()
                End Using
            Else
                Using frm As New JMunicipiosFichaDeCandidatura
                    frm.candidatura = objecto
                    frm.CentralPermiteEdicao = CentralPermiteEdicao
                    ' The form raises AtualizaCandidatura after a change, which updates
                    ' lCandidaturas and the clicked row without a full redraw.
                    AddHandler frm.AtualizaCandidatura, AddressOf AtualizaCandidatura
                    frm.ShowDialog()
                End Using
            End If
        End If
    End Sub

    ''' <summary>
    ''' Removes every loaded row for the same identification number that shares any curricular year
    ''' with the given application, then redraws the grid.
    ''' </summary>
    Private Sub ApagarCandidatura(_candidatura As CandidaturaCab)
        Dim anos As Integer() = _candidatura.LinhasCandidatura.Select(Function(x) x.AnoCurricular).ToArray()
        lCandidaturas.RemoveAll(Function(c) c.OriginalObject.NumeroDeIdentificacao = _candidatura.NumeroDeIdentificacao AndAlso c.OriginalObject.LinhasCandidatura.Any(Function(x) x.AnoCurricular.IsIn(anos)))
        PreencheGrelha()
    End Sub

    Private Sub AtualizaCandidatura(_candidatura As CandidaturaCab)
        Dim anos As Integer() = _candidatura.LinhasCandidatura.Select(Function(x) x.AnoCurricular).ToArray()
        ' Matching is by identification number plus any shared curricular year, so the person's
        ' entries for other years stay. E.g. if the edited application has a year-10 line, each
        ' loaded row of that person with a year-10 line is removed.
        lCandidaturas.RemoveAll(Function(c) c.OriginalObject.NumeroDeIdentificacao = _candidatura.NumeroDeIdentificacao AndAlso c.OriginalObject.LinhasCandidatura.Any(Function(x) x.AnoCurricular.IsIn(anos)))

        ' The row shows the application's first line in this cluster, as PreencheGrelhaAno does.
        Dim linha As CandidaturaLinha = _candidatura.LinhasCandidatura.First(Function(l) l.CodigoAgrupamento = GetCodAgrupamento())

        Dim nObject As DGRowObject
        Dim possuiEscolaDeAgrupamento As Boolean

        ' Unlike PreencheGrelhaAno, the process number is converted as is, so 0 shows as "0"
        ' unless hidden, AnoDescricao is not looked up, and ImportadaDoPortal is filled in.
        nObject = New DGRowObject With {
                .NomeAluno = _candidatura.NomeAluno, .Processo = _candidatura.Processo,
                .NumeroIdentificacao = _candidatura.NumeroDeIdentificacao, .NomeEscola = linha.OrdemPreferencia & "ª Opção - " & linha.NomeEscola.ReduzNomeEscolaMunicipio(SharedFunctions.GetNomeMunicipio()),
                .NomeCurso = linha.NomeCurso, .AnoDescricao = linha.AnoDescricao, .Disciplinas = linha.Disciplinas(),
                .ImportadaDoPortal = _candidatura.ImportadaDoPortal, .OriginalObject = _candidatura
            }

        If ProcessoOculto(_candidatura.NumeroDeIdentificacao) Then nObject.Processo = ""

        ' The new row object goes to the end of the list; name order is restored only by the next
        ' PreencheGrelha.
        lCandidaturas.Add(nObject)

        possuiEscolaDeAgrupamento =
                _candidatura.LinhasCandidatura.Any(
                    Function(x) x.CodigoAgrupamento = GetCodAgrupamento AndAlso x.Validada)

        ' The row at the stored index is reused: its colour is reset to white, then set to green
        ' for a validated line in this cluster, then pink if the application is excluded from
        ' ranking, with the last applicable colour winning.
        Dim linhaTabela As Gizmox.WebGUI.Forms.DataGridViewRow = dgMatriculas.Rows(rowIndexEdicao)
        linhaTabela.DefaultCellStyle.BackColor = Color.White
        If possuiEscolaDeAgrupamento Then linhaTabela.DefaultCellStyle.BackColor = Color.MediumAquamarine
        If _candidatura.ExcluidaDaSeriacao Then linhaTabela.DefaultCellStyle.BackColor = Color.LightPink

        ' Re-applies the active combo filter to this row alone, removing it from the grid if the
        ' edited application no longer qualifies; filter 4 has no case here.
        Select Case CInt(cmbFiltros.SelectedValue)
            Case 1
                If possuiEscolaDeAgrupamento Then dgMatriculas.Rows.Remove(linhaTabela)
            Case 2
                If Not _candidatura.NeeCei Then dgMatriculas.Rows.Remove(linhaTabela)
            Case 3
                If Not _candidatura.LinhasCandidatura.Any(Function(x) x.CodigoAgrupamento = GetCodAgrupamento() AndAlso x.TemIrmaosNaEscola) Then _
                    dgMatriculas.Rows.Remove(linhaTabela)
        End Select
    End Sub

    ''' <summary>
    ''' The escola argument is compared with the full school name from EscolaDaOferta and the curso
    ''' argument with NomeCurso; if both arguments are empty strings, the offer filter is cleared.
    ''' </summary>
    Public Sub FiltraOferta(escola As String, curso As String)
        filtroEscola = escola
        filtroCurso = curso
        PreencheGrelha()
    End Sub

    ''' <summary>
    ''' Rebuilds lCandidaturas for IdAno from the controller, then redraws the grid; with no year
    ''' selected (IdAno 0 or less) the previous list is kept.
    ''' </summary>
    Private Sub PreencheGrelhaAno()
        If IdAno <= 0 Then Return
        Dim listaCandidaturas = New List(Of DGRowObject)

        For Each cand In candidaturas.getCandidaturas(IdAno)
            ' Skips applications with no lines or with no first-preference line pointing at a
            ' school code above 0.
            If cand.LinhasCandidatura Is Nothing OrElse Not cand.LinhasCandidatura.Any(Function(l) l.OrdemPreferencia = 1 AndAlso l.CodigoEscola > 0) Then
                Continue For
            End If
            ' Keeps only applications that came from the portal (non-empty IdMatriculaDoPortal) or
            ' were created manually.
            If String.IsNullOrEmpty(cand.IdMatriculaDoPortal) AndAlso cand.CandidaturaManual = False Then
                Continue For
            End If

            ' The row shows the first line in this cluster, which may be a lower preference. E.g.
            ' an applicant whose first choice is elsewhere and whose second is here is listed as
            ' "2ª Opção - …". First throws if no line is in this cluster.
            Dim primeiraLinha As CandidaturaLinha = cand.LinhasCandidatura.First(Function(l) l.CodigoAgrupamento = GetCodAgrupamento())

            If Not primeiraLinha.CodigoEscola >= 0 Then Continue For

            If primeiraLinha.AnoCurricular > 0 Then
                ' AnosCurriculares pairs a year number (Item1) with a description (Item2); a year
                ' without a pair keeps its existing description.
                Dim tuplo = CentralCandidaturasService.AnosCurriculares().FirstOrDefault(Function(x) x.Item1 = primeiraLinha.AnoCurricular)
                If Not tuplo Is Nothing Then primeiraLinha.AnoDescricao = tuplo.Item2
            End If

            Dim processo = ""
            ' A process number of 0 shows as empty, and hidden numbers stay empty.
            If Not ProcessoOculto(cand.NumeroDeIdentificacao) Then processo = If(cand.Processo = 0, "", cand.Processo.ToString())

            Dim nObject = New DGRowObject With {
                    .NomeAluno = cand.NomeAluno, .Processo = processo,
                    .NumeroIdentificacao = cand.NumeroDeIdentificacao,
                    .NomeEscola = primeiraLinha.OrdemPreferencia & "ª Opção - " &
                                  primeiraLinha.NomeEscola.ReduzNomeEscolaMunicipio(
                                      SharedFunctions.GetNomeMunicipio()), .NomeCurso = primeiraLinha.NomeCurso,
                    .AnoDescricao = primeiraLinha.AnoDescricao, .Disciplinas = primeiraLinha.Disciplinas(),
                    .OriginalObject = cand
                }
            If ProcessoOculto(cand.NumeroDeIdentificacao) Then nObject.Processo = ""
            listaCandidaturas.Add(nObject)
        Next

        ' The list is replaced as a whole only after the loop completes.
        lCandidaturas = listaCandidaturas
        PreencheGrelha()
    End Sub

    Private Sub PreencheGrelha()
        ' The grid is cleared and the counter reset before the empty check, so an empty list
        ' leaves an empty grid reading 0.
        dgtEditar.SetBtConfigTemplate()
        dgMatriculas.Rows.Clear()
        Label6.Text = "N.º de candidatos: 0"

        If lCandidaturas Is Nothing OrElse Not lCandidaturas.Any() Then Return

        ' Filters remove rows from this deep copy only, so lCandidaturas keeps every loaded row.
        Dim dgrTemp = lCandidaturas.DeepClone
        If Not String.IsNullOrEmpty(filtroTexto) Then
            ' The search text becomes accent-free upper-case words, and a row stays if any of its
            ' words equals any search word exactly. E.g. "silva 123" keeps rows whose name has the
            ' word SILVA or whose process number is 123; partial words do not match.
            Dim options As List(Of String) = filtroTexto.StripAccents.ToUpper.Split(" "c).ToList()
            options.RemoveAll(Function(x) x.Trim = "")

            For Each cand In lCandidaturas
                Dim values As List(Of String) = GetValuesFromCandidaturaCab(cand)
                Dim numIdentificacao = cand.NumeroIdentificacao

                Dim inters = values.Intersect(options)
                If Not inters.Any Then
                    ' Removal is by identification number, so every copied row sharing that number
                    ' is dropped together.
                    dgrTemp.RemoveAll(Function(x) x.NumeroIdentificacao = numIdentificacao)
                End If
            Next

        End If

        ' Once either offer value is set, a row stays only when its full school name equals
        ' filtroEscola and its course equals filtroCurso.
        If Not String.IsNullOrEmpty(filtroEscola) OrElse Not String.IsNullOrEmpty(filtroCurso) Then _
            dgrTemp.RemoveAll(Function(x) Not EscolaDaOferta(x) = filtroEscola OrElse Not x.NomeCurso = filtroCurso)
        ' Rows are added in name order, whatever order the list holds.
        For Each o In dgrTemp.OrderBy(Function(x) x.NomeAluno)
            Select Case CInt(cmbFiltros.SelectedValue)
                ' Filter 1 hides applications already validated in this cluster.
                Case 1
                    If o.OriginalObject.LinhasCandidatura.Any(
                        Function(linha) linha.CodigoAgrupamento = GetCodAgrupamento AndAlso linha.Validada) Then
                        Continue For
                    End If
                Case 2
                    ' Filter 2 keeps only applications with NEE declared.
                    If Not o.OriginalObject.NEEDeclarado Then Continue For
                Case 3
                    ' Filter 3 keeps applications with a sibling flag on a line in this cluster.
                    If Not o.OriginalObject.LinhasCandidatura.Any(Function(linha As CandidaturaLinha)
                                                                      Return _
                                                                          linha.CodigoAgrupamento = GetCodAgrupamento() AndAlso
                                                                          linha.TemIrmaosNaEscola
                                                                  End Function) Then _
                        Continue For
                Case 4
                    ' Filter 4 keeps single-line applications whose only line is in this cluster.
                    If o.OriginalObject.LinhasCandidatura.Count > 1 OrElse o.OriginalObject.LinhasCandidatura.First.CodigoAgrupamento <> GetCodAgrupamento Then
                        Continue For
                    End If
            End Select

            dgMatriculas.Rows.Add(o.OriginalObject.IdMatriculaDoPortal, o.NomeAluno, o.Processo, o.NumeroIdentificacao,
                                  o.NomeEscola, o.NomeCurso.ReduzNomeCursoMunicipio, o.Disciplinas,
                                  MyResources _
                                      .GetIcon(MyResourcesIcons _
                                                   .Editar))
            ' The Tag links the grid row back to its row object for the edit click.
            dgMatriculas.LastRow.Tag = o

            ' Colours are applied green, then pink, then yellow, so a manual application shows
            ' yellow even when validated or excluded.
            If o.OriginalObject.LinhasCandidatura.Any(Function(x) x.CodigoAgrupamento = GetCodAgrupamento AndAlso x.Validada) Then _
                dgMatriculas.LastRow.DefaultCellStyle.BackColor = Color.MediumAquamarine

            If o.OriginalObject.ExcluidaDaSeriacao Then dgMatriculas.LastRow.DefaultCellStyle.BackColor = Color.LightPink
            If o.OriginalObject.CandidaturaManual Then dgMatriculas.LastRow.DefaultCellStyle.BackColor = Color.Yellow
        Next

        ' The count is of grid rows, i.e. after all filters.
        Label6.Text = "N.º de candidatos: " & dgMatriculas.RowCount
    End Sub

    ''' <summary>
    ''' Changing year clears the text and offer filters, rereads the permissions, reloads the
    ''' applications and offers, and shows the last import text.
    ''' </summary>
    Public Sub cmbAno_SelectedValueChanged(idAno As Integer, nomeAno As String)
        Me.IdAno = idAno
        Me.NomeAno = nomeAno
        filtroCurso = ""
        filtroEscola = ""
        filtroTexto = ""

        MudaEstadoButoesCriarImportar()
        PreencheGrelhaAno()
        GetOfertas()
        lblAviso.Text = candidaturas.getLastImportDate(idAno)
        ' The control is disabled when that import text is empty or says no import was made.
        Enabled = Not lblAviso.Text.IsIn("", "Importação não realizada")
    End Sub


    ''' <summary>
    ''' Collects the searchable words of a row, accent-free and upper-case, plus the portal id
    ''' unchanged; null fields are skipped.
    ''' </summary>
    Private Function GetValuesFromCandidaturaCab(cand As DGRowObject) As List(Of String)
        Dim list = New List(Of String)
        If Not cand.NomeAluno Is Nothing Then _
            list.AddRange(cand.NomeAluno.StripAccents.ToUpper.Split(" "c))
        If Not cand.Processo Is Nothing Then _
            list.AddRange(cand.Processo.StripAccents.ToUpper.Split(" "c))
        If Not cand.NumeroIdentificacao Is Nothing Then _
            list.AddRange(cand.NumeroIdentificacao.StripAccents.ToUpper.Split(" "c))
        If Not cand.NomeEscola Is Nothing Then _
            list.AddRange(cand.NomeEscola.StripAccents.ToUpper.Split(" "c))
        If Not cand.NomeCurso Is Nothing Then _
            list.AddRange(cand.NomeCurso.StripAccents.ToUpper.Split(" "c))
        If Not cand.AnoDescricao Is Nothing Then _
            list.AddRange(cand.AnoDescricao.StripAccents.ToUpper.Split(" "c))
        If Not cand.Disciplinas Is Nothing Then _
            list.AddRange(cand.Disciplinas.StripAccents.ToUpper.Split(" "c))
        If Not String.IsNullOrEmpty(cand.OriginalObject.IdMatriculaDoPortal) Then _
            list.Add(cand.OriginalObject.IdMatriculaDoPortal)
        Return list
    End Function

    Public Sub btnFiltro_Click(txtFiltro As String)
        filtroTexto = txtFiltro
        PreencheGrelha()
    End Sub

    Public Sub btnLimpar_Click()
        filtroTexto = ""
        PreencheGrelha()
    End Sub

    Private Sub btExcel_Click(sender As Object, e As EventArgs) Handles btExcel.Click
        ' Exports the rows currently in the grid, so the active filters also shape the file.
        SendFile(dgMatriculas.ToDataTableByHeaderText(True, Nothing).ExportToNewByteArrayExcel(), "Candidaturas.xls",
                 DownloadContentType.Excel)
    End Sub

    Private Sub MudaEstadoButoesCriarImportar()
        'Se o periodo definido para enviar/editar que tem interseção
        '      Pode enviar (independentemente da presença de novas versões)
        '       Pode editar
        'Senão
        '      Não Pode enviar
        '      Não pode editar
        centralPermiteEnvio = SharedFunctions.CentralPermiteEnvio(IdAno)
        CentralPermiteEdicao = SharedFunctions.CentralPermiteEdicao(IdAno)
    End Sub

    Private Sub NovaCandidaturaReingresso()
        ' A year with IdAno below 14, including none selected, gets the same warning and no form.
        If (IdAno <= 0) Then
            MyMsg.W("Deve ter selecionado o 10.º ano para poder criar candidaturas de reingresso")
            Exit Sub
        ElseIf IdAno < 14 Then
            MyMsg.W("Deve ter selecionado o 10.º ano para poder criar candidaturas de reingresso")
            Exit Sub
        End If

        ' The form receives the distinct identification numbers already loaded for the year.
        Dim lista As List(Of String) =
                (From o In lCandidaturas Select o.NumeroIdentificacao Distinct).ToList()
        Dim frm As New JCandidaturasMudancaCurso
        frm.PopulateForm(lista)
        frm.ShowDialog()
    End Sub

    Private Sub btnNovasCandidaturas_Click(sender As Object, e As EventArgs) Handles btnNovasCandidaturas.Click
        NovaCandidaturaReingresso()
    End Sub

    Private Sub ckbNaoValidadas_CheckedChanged(sender As Object, e As System.EventArgs)
        PreencheGrelha()
    End Sub

    Public Sub AbreMudancaDeEscola()
        Dim form As JMudancaDeEscolaEmMass = New JMudancaDeEscolaEmMass
        ' Passes every loaded application, not just the visible ones, with RefreshMenu so the form
        ' can reload the year afterwards.
        Dim list As List(Of CandidaturaCab) =
                (From Go As DGRowObject In lCandidaturas Select Go.OriginalObject).ToList()
        form.Populate(list, AddressOf RefreshMenu)
        form.ShowDialog()
    End Sub

    Private Sub RefreshMenu()
        ' Reloading reuses the year-change path, which also clears the text and offer filters.
        cmbAno_SelectedValueChanged(IdAno, NomeAno)
    End Sub

    Private Sub cmbFiltros_SelectedValueChanged(sender As Object, e As EventArgs)
        PreencheGrelha()
    End Sub

    ''' <summary>
    ''' One grid row: display texts prepared from an application, with the application itself kept
    ''' in OriginalObject.
    ''' </summary>
    Friend Class DGRowObject
        Public Property NomeAluno As String
        Public Property Processo As String
        Public Property NumeroIdentificacao As String
        Public Property NomeEscola As String
        Public Property NomeCurso As String

        Public Property AnoDescricao As String
        Public Property Disciplinas As String
        Public Property ImportadaDoPortal As Boolean

        Public Property OriginalObject As CandidaturaCab
    End Class


End Class
