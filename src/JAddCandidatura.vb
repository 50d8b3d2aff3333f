Imports Gizmox.WebGUI.Forms
Imports InovarSisoDal.CentralCandidaturas

''' <summary>
''' A manual application for one curricular year: the pupil, the guardian and the preferences among
''' the group's schools and the year's courses, sent to the central.
''' </summary>
Public Class JAddCandidatura

    ''' <summary>Raised when the central took the application.</summary>
    Public Event AtualizaCandidaturas()

    ''' <summary>
    ''' The curricular year given to Populate. It picks the courses offered and is stamped on every
    ''' preference, so Populate has to run before any preference is added.
    ''' </summary>
    Private idAno As Integer
    ''' <summary>
    ''' Preferences in the order they were clicked. They are never removed here, so their order
    ''' numbers run 1, 2, 3… with no gaps, and they become the application's lines unchanged.
    ''' </summary>
    Private ReadOnly preferencias As New List(Of CandidaturaLinha)

    ''' <summary>
    ''' The school combo's value is CodigoEscolaMISI, which becomes the line's CodigoEscola. The
    ''' course list depends on idAno.
    ''' </summary>
    Public Sub Populate(idAno As Integer)
        Me.idAno = idAno
        cmbEscola.DisplayMember = "NomeEscola"
        cmbEscola.ValueMember = "CodigoEscolaMISI"
        cmbEscola.DataSource = NegocioEstatico.GetEscolas(True)
        cmbCurso.DisplayMember = "Item2"
        cmbCurso.ValueMember = "Item1"
        cmbCurso.DataSource = Listas.CursosPorAno(idAno)
    End Sub

    ''' <summary>Adds the chosen school and course as the next preference.</summary>
    Private Sub btnAdicionarPreferencia_Click(sender As Object, e As EventArgs) Handles btnAdicionarPreferencia.Click
        ' A school is required and a course is not: with no course chosen the line carries course
        ' code 0.
        If cmbEscola.SelectedItem Is Nothing Then Exit Sub
        ' With two preferences already listed, the new line gets order 3. The school year,
        ' municipality and group come from the session's current values, not from the form.
        Dim linha As New CandidaturaLinha With {
            .OrdemPreferencia = preferencias.Count + 1,
            .AnoCurricular = idAno,
            .AnoLetivo = SharedFunctions.GetAnoLetivoCentral(),
            .CodigoMunicipio = SharedFunctions.GetCodMunicipio(),
            .CodigoAgrupamento = SharedFunctions.GetCodAgrupamento(),
            .CodigoEscola = CInt(cmbEscola.SelectedValue),
            .NomeEscola = cmbEscola.Text,
            .CodigoCurso = If(cmbCurso.SelectedItem Is Nothing, 0, CInt(cmbCurso.SelectedValue)),
            .NomeCurso = cmbCurso.Text}
        preferencias.Add(linha)
        ' The list shows the preference as, for example, "3. School - Course", from the same order
        ' number that goes to the central.
        lstPreferencias.Items.Add(linha.OrdemPreferencia & ". " & linha.NomeEscola & " - " & linha.NomeCurso)
    End Sub

    Private Sub btnEnviar_Click(sender As Object, e As EventArgs) Handles btnEnviar.Click
        ' Only the name and the document are checked. The other text fields go as typed, possibly
        ' empty, and an application with no preferences is not refused here.
        If txtNomeAluno.Text.Trim = "" OrElse txtDocumento.Text.Trim = "" Then
            EnsinoBasico.MyMsg.W("Tem de indicar o nome e o documento de identificação do aluno")
            Exit Sub
        End If
        ' A date that cannot be read goes as 1900-01-01, which the application's record shows as none.
        Dim nascimento As Date
        ' The text must match dd-MM-yyyy exactly, so "05-03-2015" reads as 5 March 2015, while
        ' "5/3/2015" or "2015-03-05" falls back.
        If Not Date.TryParseExact(txtDtnNascimento.Text, "dd-MM-yyyy", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, nascimento) Then
            nascimento = New Date(1900, 1, 1)
        End If
        Dim candidatura As New CandidaturaCab With {
            .CandidaturaManual = True,
            .AnoLetivo = SharedFunctions.GetAnoLetivoCentral(),
            .CodigoMunicipio = SharedFunctions.GetCodMunicipio(),
            .CodigoAgrupamentoMISIEnvio = SharedFunctions.GetCodAgrupamento(),
            .NomeAluno = txtNomeAluno.Text.Trim,
            .NumeroDeIdentificacao = txtDocumento.Text.Trim,
            .DataNascimento = nascimento,
            .MoaradaAluno = txtMoradaAluno.Text,
            .CodigoPostalAluno = txtCodPostalAluno.Text,
            .LocalidadeAluno = txtLocalidadeAluno.Text,
            .NomeEncEduc = txtNomeEE.Text,
            .MoaradaResidenciaEncEduc = txtMoradaResidenciaEE.Text,
            .CodigoPostalResidenciaEncEduc = txtCodPostalResidenciaEE.Text,
            .LocalidadeResidenciaEncEduc = txtLocalidadeResidenciaEE.Text}
        ' The preferences keep the order they were added in, which matches their OrdemPreferencia.
        candidatura.LinhasCandidatura.AddRange(preferencias)

        ' A one-item list is sent with no progress bar. The answers come back keyed by
        ' identification and name, so the first value is this application's answer: the central's
        ' text, or the request's error message when it did not complete.
        Dim resposta As String = CentralCandidaturasService.EnviaCandidaturasV2(SharedFunctions.GetCodMunicipio(), SharedFunctions.GetCodAgrupamento(),
                                                                               New List(Of CandidaturaCab) From {candidatura}, candidatura.AnoLetivo,
                                                                               SessionHelper.Username, Nothing).Values.First()
        ' The answer is shown whether or not the central accepted it.
        EnsinoBasico.MyMsg.W(resposta)
        ' The central's answer says "sucesso" when it kept the application.
        If resposta.ToLower.Contains("sucesso") Then RaiseEvent AtualizaCandidaturas()
    End Sub

End Class
