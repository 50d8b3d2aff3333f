Imports Gizmox.WebGUI.Forms
Imports InovarSisoDal.CentralCandidaturas

''' <summary>
''' Chooses one offer (school and course) of the group for a curricular year and opens the
''' comparator with its applications: a criteria column, then one column per application.
''' </summary>
Public Class JSeleccaoDeCandidaturasComparacao

    ''' <summary>
    ''' Populate must run before the compare button is clicked, because it stores the curricular
    ''' year and fills the combo that the click reads back. Each combo item is a tuple of the offer
    ''' and its "school - course" label. The click uses that offer to fetch its lines and turns them
    ''' into semicolon-separated rows for JComparadorCandidaturas.
    ''' </summary>
    Private ReadOnly controller As New CandidaturasController
    Private idAno As Integer

    Public Sub Populate(idAno As Integer)
        Me.idAno = idAno
        Dim ofertas = controller.getOfertasComparador(idAno)
        cmbOfertas.DisplayMember = "Item2"
        ' With DisplayMember "Item2" and no ValueMember, SelectedItem is the whole tuple, so the
        ' click can take the offer from Item1.
        cmbOfertas.DataSource = ofertas.Select(Function(o) Tuple.Create(o, o.NomeEscola & " - " & o.NomeCurso)).ToList()
        ' With no offers the button stays disabled, so the click is not reached with an empty
        ' combo.
        btnComparar.Enabled = ofertas.Any
    End Sub

    Private Sub btnComparar_Click(sender As Object, e As EventArgs) Handles btnComparar.Click
        Dim oferta As OfertasCentral = cmbOfertas.SelectedItem.Item1
        ' The order here fixes the column order in every row: first by preference, then by
        ' identification number.
        Dim linhas = controller.getCandidaturasComparador(idAno, oferta.CodigoEscola, oferta.CodigoCurso).
            OrderBy(Function(l) l.OrdemPreferencia).ThenBy(Function(l) l.NumeroDeIdentificacao).ToList()

        ' One line per criterion, the answers of the applications in the header's order.
        Dim criterio = Function(nome As String, resposta As Func(Of CandidaturaLinha, String)) _
                           String.Join(";", {nome}.Concat(linhas.Select(resposta)))
        Dim simNao = Function(b As Boolean) If(b, "Sim", "Não")
        ' The first row is the header: "Critérios", then one cell per application, such as "123
        ' (2.ª opção)".
        Dim csv As New List(Of String) From {
            criterio("Critérios", Function(l) l.NumeroDeIdentificacao & " (" & l.OrdemPreferencia & ".ª opção)"),
            criterio("Irmãos na escola", Function(l) simNao(l.TemIrmaosNaEscola) & If(l.TemIrmaosNaEscola AndAlso Not String.IsNullOrEmpty(l.NomesIrmaos), ": " & l.NomesIrmaos, "")),
            criterio("Frequentou IPSS da área", Function(l) simNao(l.FrequentouIpssDaArea)),
            criterio("Residência do aluno na área de influência", Function(l) simNao(l.AreaInfluenciaCasaAluno)),
            criterio("Residência do encarregado de educação na área de influência", Function(l) simNao(l.AreaInfluenciaCasaEncEdu)),
            criterio("Trabalho do aluno na área de influência", Function(l) simNao(l.AreaInfluenciaTrabalhoAluno)),
            criterio("Trabalho do encarregado de educação na área de influência", Function(l) simNao(l.AreaInfluenciaTrabalhoEncEdu))}

        ' Using disposes the comparator once its modal dialog closes.
        Using f As New JComparadorCandidaturas With {.csv = csv.ToArray()}
            f.ShowDialog()
        End Using
    End Sub
End Class
