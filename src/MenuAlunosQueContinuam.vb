' Loads the applications of continuing students for one year and turns each into a grid row built
' from its first-preference line. It then shows those rows sorted by name, filtered by free text
' and by school and course. lCandidaturas keeps every loaded row, and PreencheGrelha rebuilds the
' grid from a filtered copy; every filter setter and each reload ends by calling it. Clicking the
' edit column opens an exclusion dialog, whose events update the clicked row's object and colour
' through rowIndexClick. Populate must run first because it creates the controller that loading
' uses.
Imports Gizmox.WebGUI.Forms
Imports InovarDal
Imports System.Linq
Imports InovarSisoDal.CentralCandidaturas
Imports InovarMais.Core.Web
Imports InovarMais.Core.Extensions

Public Class MenuAlunosQueContinuam
    Inherits UserControlBase

    ''' <summary>
    ''' Year kept so that RefreshMenu can reload the same year.
    ''' </summary>
    Private _idAno As Integer
    Private controller As AlunosQueContinuamController
    ''' <summary>
    ''' Every loaded row, never filtered; GetCandidaturasCarregadas, AbreMudancaDeEscola and the
    ''' filtering all read from it, and it stays Nothing until the first load.
    ''' </summary>
    Private lCandidaturas As List(Of DGRowObject)
    ''' <summary>
    ''' Set only in cmbAno_SelectedValueChanged, so it stays False after Populate alone; it is
    ''' passed to the exclusion dialog.
    ''' </summary>
    Private centralPermiteEdicao As Boolean

    'Filtros
    Private filtroCurso As String
    Private filtroEscola As String
    ''' <summary>
    ''' Free-text filter; Nothing or empty means no text filter.
    ''' </summary>
    Private filtroTexto As String

    ''' <summary>
    ''' Grid row index of the last click, read later by the dialog callbacks to find the row to
    ''' recolour.
    ''' </summary>
    Private rowIndexClick As Integer

    Public Sub Populate(ByVal idAno As Integer)
        _idAno = idAno
        controller = New AlunosQueContinuamController
        GetCandidaturasAndFill()
    End Sub
    ''' <summary>
    ''' Returns the objects behind all loaded rows whatever the filters; a load must have run first.
    ''' </summary>
    Public Function GetCandidaturasCarregadas() As List(Of InovarSisoDal.CentralCandidaturas.CandidaturaCab)
        Return lCandidaturas.Select(Function(x) x.OriginalObject).ToList
    End Function
    ''' <summary>
    ''' Empties only the grid; lCandidaturas and the filters remain, so the next PreencheGrelha
    ''' brings the rows back.
    ''' </summary>
    Public Sub Clear()
        DG.Clear()
    End Sub
    Private Sub GetCandidaturasAndFill()
        ' The list is rebuilt from scratch on each load, so rows from a previous year never
        ' remain.
        lCandidaturas = New List(Of DGRowObject)
        EnsinoBasico.UiExtensions.SetBtConfigTemplate(dgtEditar)
        Dim _lCandidaturas = controller.GetAlunos(_idAno)

        For Each cand As InovarSisoDal.CentralCandidaturas.CandidaturaCab In _lCandidaturas
            ' Applications without any line of preference 1 and a positive school code get no row.
            If cand.LinhasCandidatura Is Nothing OrElse Not cand.LinhasCandidatura.Any(Function(l) l.OrdemPreferencia = 1 AndAlso l.CodigoEscola > 0) Then
                Continue For
            Else
                ' First cannot fail here because the Any check above found a match.
                Dim linha As CandidaturaLinha = cand.LinhasCandidatura.First(Function(l) l.OrdemPreferencia = 1 AndAlso l.CodigoEscola > 0)

                ' CodigoEscola is already above 0, so only AnoCurricular decides; a line with
                ' AnoCurricular 0 skips the application.
                If linha.CodigoEscola >= 0 AndAlso linha.AnoCurricular > 0 Then
                    ' The description is written onto the loaded line itself; with no matching
                    ' tuple, AnoDescricao keeps whatever it held.
                    Dim descAno = CentralCandidaturasService.AnosCurriculares.FirstOrDefault(Function(x) x.Item1 = linha.AnoCurricular)
                    If descAno IsNot Nothing Then
                        linha.AnoDescricao = descAno.Item2
                    End If
                Else
                    Continue For
                End If
                ' Shown empty when ProcessoOculto holds or Processo is 0; a Processo of 1234 shows
                ' as "1234".
                Dim _processo As String = ""
                If Not SharedFunctions.ProcessoOculto(cand.NumeroDeIdentificacao) Then
                    _processo = If(cand.Processo = 0, "", cand.Processo.ToString())
                End If
                Dim dgobj As New DGRowObject With {
                    .NomeAluno = cand.NomeAluno,
                    .Processo = _processo,
                    .NumeroIdentificacao = cand.NumeroDeIdentificacao,
                    .NomeEscola = linha.NomeEscola,
                    .NomeCurso = linha.NomeCurso,
                    .AnoDescricao = linha.AnoDescricao,
                    .Disciplinas = linha.Disciplinas(),
                    .ImportadaDoPortal = cand.ImportadaDoPortal,
                    .OriginalObject = cand}

                lCandidaturas.Add(dgobj)
            End If
        Next

        ' Filters set earlier still apply after a reload.
        PreencheGrelha()
    End Sub

    Public Sub Filtra(ByVal escola As String, ByVal curso As String)
        filtroEscola = escola
        filtroCurso = curso
        PreencheGrelha()
    End Sub

    Private Sub PreencheGrelha()
        DG.Clear()
        ' Filters remove rows from this copy only, so lCandidaturas keeps every loaded application
        ' and a later filter change can bring rows back. The rows are the loaded objects
        ' themselves, so changes made through a row's Tag stay.
        Dim listToDG As List(Of DGRowObject) = lCandidaturas.ToList()

        Dim listaPalavras As List(Of String)
        If Not String.IsNullOrEmpty(filtroTexto) Then

            ' Filter words are only upper-cased and split on spaces, with blank pieces dropped;
            ' row words are also accent-stripped.
            listaPalavras = filtroTexto.ToUpper().Split(" "c).ToList()

            listaPalavras.RemoveAll(Function(x) x.Trim = "")

            For Each candidatura As DGRowObject In lCandidaturas

                Dim valoresObj As List(Of String) = GetValuesFromCandidaturaCab(candidatura)
                Dim id As String = candidatura.NumeroIdentificacao
                ' A row stays if any of its tokens equals any filter word exactly. For example,
                ' "ana silva" keeps a row named "Ana Costa" through the token "ANA".
                If Not valoresObj.Intersect(listaPalavras).Any() Then
                    ' Removal is by identification number, so every row sharing that number leaves
                    ' the copy.
                    listToDG.RemoveAll(Function(x) x.NumeroIdentificacao = id)
                End If
            Next
        End If

        If Not String.IsNullOrEmpty(filtroEscola) OrElse Not String.IsNullOrEmpty(filtroCurso) Then
            ' A row stays only if both school and course equal the filter values; VB treats
            ' Nothing and "" as equal here, so an empty course keeps only rows whose course is
            ' empty or Nothing.
            listToDG.RemoveAll(Function(x) x.NomeEscola <> filtroEscola OrElse x.NomeCurso <> filtroCurso)
        End If
        For Each i As DGRowObject In listToDG.OrderBy(Function(x) x.NomeAluno)
            DG.Rows.Add(i.NomeAluno, i.Processo, i.NumeroIdentificacao, UiExtensions.ReduzNomeEscolaMunicipio(i.NomeEscola, SharedFunctions.GetNomeMunicipio()), UiExtensions.ReduzNomeCursoMunicipio(i.NomeCurso), i.Disciplinas, i.ImportadaDoPortal)
            ' The Tag holds the row object itself, which the click and the callbacks use.
            DG.LastRow.Tag = i
            ' Green marks a validated line in the current cluster; pink is applied after it, so
            ' exclusion wins.
            If i.OriginalObject.LinhasCandidatura.Any(Function(x) x.CodigoAgrupamento = SharedFunctions.GetCodAgrupamento() AndAlso x.Validada = True) Then
                DG.LastRow.DefaultCellStyle.BackColor = Drawing.Color.MediumAquamarine
            End If

            If i.OriginalObject.ExcluidaDaSeriacao Then
                DG.LastRow.DefaultCellStyle.BackColor = Drawing.Color.LightPink
            End If

        Next
        ' Counts the rows actually shown after filtering.
        Me.Label6.Text = "N.º de alunos: " & DG.Rows.Count
    End Sub

    ''' <summary>
    ''' Needs the controller created by Populate, since the reload uses it.
    ''' </summary>
    Public Sub cmbAno_SelectedValueChanged(ByVal idAno As Integer)
        _idAno = idAno

        centralPermiteEdicao = SharedFunctions.CentralPermiteEdicao(idAno)

        ' The text put here also decides whether DG_CellClick reacts to clicks.
        lblAviso.Text = New CandidaturasController().getLastImportDate(idAno)

        GetCandidaturasAndFill()
    End Sub

    ''' <summary>
    ''' Gathers each non-null display field, accent-stripped, upper-cased and split on spaces, as
    ''' the tokens the text filter matches against.
    ''' </summary>
    Private Function GetValuesFromCandidaturaCab(ByVal cand As DGRowObject) As List(Of String)
        Dim filtroLista As New List(Of String)
        If cand.NomeAluno IsNot Nothing Then
            filtroLista.AddRange(cand.NomeAluno.StripAccents().ToUpper().Split(" "c))
        End If

        If cand.Processo IsNot Nothing Then
            filtroLista.AddRange(cand.Processo.StripAccents().ToUpper().Split(" "c))
        End If

        If cand.NumeroIdentificacao IsNot Nothing Then
            filtroLista.AddRange(cand.NumeroIdentificacao.StripAccents().ToUpper().Split(" "c))
        End If

        If cand.NomeEscola IsNot Nothing Then
            filtroLista.AddRange(cand.NomeEscola.StripAccents().ToUpper().Split(" "c))
        End If
        If cand.NomeCurso IsNot Nothing Then
            filtroLista.AddRange(cand.NomeCurso.StripAccents().ToUpper().Split(" "c))
        End If
        If cand.AnoDescricao IsNot Nothing Then
            filtroLista.AddRange(cand.AnoDescricao.StripAccents().ToUpper().Split(" "c))
        End If

        If cand.Disciplinas IsNot Nothing Then
            filtroLista.AddRange(cand.Disciplinas.StripAccents().ToUpper().Split(" "c))
        End If

        If Not String.IsNullOrEmpty(cand.OriginalObject.IdMatriculaDoPortal) Then
            ' Added unchanged, so a filter word matches it only if the id already equals its
            ' upper-cased form.
            filtroLista.Add(cand.OriginalObject.IdMatriculaDoPortal)
        End If

        Return filtroLista
    End Function

    Public Sub btnFiltro_Click(ByVal txtFiltro As String)
        filtroTexto = txtFiltro
        PreencheGrelha()
    End Sub

    ''' <summary>
    ''' Resets only the text filter; the school and course filters stay.
    ''' </summary>
    Public Sub btnLimpar_Click()
        filtroTexto = ""
        PreencheGrelha()
    End Sub

    Private Sub DG_CellClick(ByVal sender As Object, ByVal e As Gizmox.WebGUI.Forms.DataGridViewCellEventArgs) Handles DG.CellClick
        ' Stored before the guard so the callbacks always see the latest click.
        rowIndexClick = e.RowIndex
        If lblAviso.Text = "Importação não realizada" Then
            Exit Sub
        End If
        ' The header row has index -1, so only data cells in the edit column open the dialog.
        If e.ColumnIndex = dgtEditar.Index AndAlso e.RowIndex >= 0 Then
            Dim candidatura As DGRowObject = CType(DG.Rows(e.RowIndex).Tag, DGRowObject)

            Dim menu As New JExclusaoDaSeriacao()
            menu.Populate(candidatura.OriginalObject, centralPermiteEdicao)
            ' Handlers are attached to each new dialog instance, which is shown modally.
            AddHandler menu.AtualizaInformacao, AddressOf AtualizaExclusao
            AddHandler menu.AtualizaCandidatura, AddressOf AtualizaCandidatura
            menu.ShowDialog()
        End If
    End Sub

    ''' <summary>
    ''' Replaces the loaded row or rows for the updated application and recolours the clicked row;
    ''' the cell texts stay as they are until the next PreencheGrelha.
    ''' </summary>
    Private Sub AtualizaCandidatura(ByVal _candidatura As InovarSisoDal.CentralCandidaturas.CandidaturaCab)
        Dim anosCandidatura = _candidatura.LinhasCandidatura.Select(Function(x) x.AnoCurricular).ToArray

        ' If the update has lines in years 7 and 8, any loaded row with the same identification
        ' number and a line in year 8 is dropped.
        lCandidaturas.RemoveAll(Function(c) c.OriginalObject.NumeroDeIdentificacao = _candidatura.NumeroDeIdentificacao AndAlso c.OriginalObject.LinhasCandidatura.Any(Function(l) l.AnoCurricular.IsIn(anosCandidatura)))

        ' First raises an exception if the updated application has no preference-1 line with a
        ' positive school code.
        Dim linha As CandidaturaLinha = _candidatura.LinhasCandidatura.First(Function(l) l.OrdemPreferencia = 1 AndAlso l.CodigoEscola > 0)

        Dim obj As New DGRowObject With {
                    .NomeAluno = _candidatura.NomeAluno,
                    .Processo = CStr(_candidatura.Processo),
                    .NumeroIdentificacao = _candidatura.NumeroDeIdentificacao,
                    .NomeEscola = linha.NomeEscola,
                    .NomeCurso = linha.NomeCurso,
                    .AnoDescricao = linha.AnoDescricao,
                    .Disciplinas = linha.Disciplinas(),
                    .ImportadaDoPortal = _candidatura.ImportadaDoPortal,
                    .OriginalObject = _candidatura}

        If SharedFunctions.ProcessoOculto(_candidatura.NumeroDeIdentificacao) Then
            obj.Processo = ""
        End If
        lCandidaturas.Add(obj)

        Dim transitada As Boolean = _candidatura.LinhasCandidatura.Any(Function(x) x.CodigoAgrupamento = SharedFunctions.GetCodAgrupamento() AndAlso x.Validada = True)

        Dim row As DataGridViewRow = DG.Rows(rowIndexClick)

        ' Reset to white first so an earlier colour does not survive; pink is checked last and
        ' overrides green.
        row.DefaultCellStyle.BackColor = Drawing.Color.White

        If transitada Then
            row.DefaultCellStyle.BackColor = Drawing.Color.MediumAquamarine
        End If

        If _candidatura.ExcluidaDaSeriacao Then
            row.DefaultCellStyle.BackColor = Drawing.Color.LightPink
        End If
    End Sub

    Private Sub AtualizaExclusao(ByVal excluido As Boolean, ByVal cei As Boolean, ByVal reduz As Boolean, ByVal abono As Integer)
        Dim alunoDG As DGRowObject = CType(DG.Rows(rowIndexClick).Tag, DGRowObject)
        ' The object is shared with lCandidaturas, so these values persist through later
        ' refilters.
        alunoDG.OriginalObject.ExcluidaDaSeriacao = excluido
        alunoDG.OriginalObject.NeeCei = cei
        alunoDG.OriginalObject.NeeReduzTurma = reduz
        alunoDG.OriginalObject.EscalaoAbonoFamilia = abono

        Dim transitada As Boolean = alunoDG.OriginalObject.LinhasCandidatura.Any(Function(x) x.CodigoAgrupamento = SharedFunctions.GetCodAgrupamento() AndAlso x.Validada = True)

        Dim row As DataGridViewRow = DG.Rows(rowIndexClick)

        row.DefaultCellStyle.BackColor = Drawing.Color.White

        If transitada Then
            row.DefaultCellStyle.BackColor = Drawing.Color.MediumAquamarine
        End If

        If excluido Then
            row.DefaultCellStyle.BackColor = Drawing.Color.LightPink
        End If
    End Sub

    Public Sub AbreMudancaDeEscola()
        Dim alterarEmMass As New JMudancaDeEscolaEmMass()
        ' Passes every loaded application, not just the filtered ones, and reloads through
        ' RefreshMenu afterwards.
        alterarEmMass.Populate(lCandidaturas.Select(Function(x) x.OriginalObject).ToList, AddressOf Me.RefreshMenu)
        alterarEmMass.ShowDialog()
    End Sub

    Private Sub RefreshMenu()
        ' Reloading through the year handler also refreshes the edit permission and the import
        ' label.
        cmbAno_SelectedValueChanged(_idAno)
    End Sub
    ''' <summary>
    ''' Display strings for one grid row plus the application they came from.
    ''' </summary>
    Friend Class DGRowObject
        Property NomeAluno As String
        Property Processo As String
        Property NumeroIdentificacao As String
        Property NomeEscola As String
        Property NomeCurso As String
        Property AnoDescricao As String
        Property Disciplinas As String
        Property ImportadaDoPortal As Boolean
        Property OriginalObject As InovarSisoDal.CentralCandidaturas.CandidaturaCab
    End Class

End Class
