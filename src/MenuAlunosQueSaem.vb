Imports InovarDal
Imports InovarMais.Core.Extensions

''' <summary>
''' The departing pupils' tab: the group's pupils of the level that applies for the chosen year who
''' apply to another group, with the group they apply to.
''' </summary>
Public Class MenuAlunosQueSaem

    Private _idAno As Integer
    Private lAlunos As List(Of String())
    Private filtroTexto As String

    Public Sub Populate(ByVal idAno As Integer)
        _idAno = idAno
        GetAlunosAndFill()
    End Sub

    Public Sub Clear()
        DG.Clear()
    End Sub

    Public Sub CmbAno_SelectedValueChanged(ByVal idAno As Integer)
        Populate(idAno)
    End Sub

    Private Sub GetAlunosAndFill()
        lAlunos = New List(Of String())
        Dim alunos = New AlunosQueSaemController().GetAlunosQueSaem(_idAno)
        ' The other groups the pupil applies to for this year, by preference.
        Dim agrupamentos = alunos.Where(Function(a) a.cabecalhoCentral IsNot Nothing).ToDictionary(Function(a) a,
            Function(a) a.cabecalhoCentral.LinhasCandidatura.Where(Function(l) l.AnoCurricular = _idAno AndAlso l.CodigoAgrupamento <> SharedFunctions.GetCodAgrupamento()).
                OrderBy(Function(l) l.OrdemPreferencia).Select(Function(l) l.CodigoAgrupamento).Distinct().ToList())
        Dim codigos = agrupamentos.Values.SelectMany(Function(x) x).Distinct().ToList()
        Dim nomes As New Dictionary(Of Integer, String)
        If codigos.Any Then
            For Each agr In DALMISI.DB.Select().From(DALMISI.Agrupamentos_Misi.Schema).Where(DALMISI.Agrupamentos_Misi.Columns.Cod_Agrupamento).In(codigos).ExecuteAsCollection(Of DALMISI.Agrupamentos_MisiCollection)()
                nomes(agr.Cod_Agrupamento) = agr.Nome_Agrupamento
            Next
        End If
        For Each a In alunos
            Dim agrupamento As String = ""
            If agrupamentos.ContainsKey(a) Then agrupamento = String.Join(", ", agrupamentos(a).Select(Function(c) If(nomes.ContainsKey(c), nomes(c), c.ToString())))
            lAlunos.Add({a.nome, a.processo.ToString(), a.escola, a.turma, a.nif, agrupamento})
        Next
        PreencheGrelha()
    End Sub

    Private Sub PreencheGrelha()
        DG.Clear()
        Dim listToDG As IEnumerable(Of String()) = lAlunos
        If Not String.IsNullOrEmpty(filtroTexto) Then
            Dim listaPalavras = filtroTexto.ToUpper().Split(" "c).Where(Function(x) x.Trim <> "").ToList()
            ' As in the other tabs, a row stays if one search word equals one of its words.
            listToDG = lAlunos.Where(Function(a) a.SelectMany(Function(v) If(v, "").StripAccents().ToUpper().Split(" "c)).Intersect(listaPalavras).Any())
        End If
        For Each a In listToDG.OrderBy(Function(x) x(0))
            DG.Rows.Add(a)
        Next
        Me.Label6.Text = "N.º de alunos: " & DG.Rows.Count
    End Sub

    Public Sub btnFiltro_Click(ByVal txtFiltro As String)
        filtroTexto = txtFiltro
        PreencheGrelha()
    End Sub

    Public Sub btnLimpar_Click()
        filtroTexto = ""
        PreencheGrelha()
    End Sub

End Class
