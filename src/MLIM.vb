''' <summary>
''' The list of candidates in other municipalities (PDF): the applications that go from this group
''' to another municipality and those that come from one, as CandidaturasInterMunicipaisController
''' finds them, for the central's school year.
''' </summary>
Public Class MLIM
    Inherits EnsinoBasico.ListaPdf

    Public Sub New(controller As CandidaturasInterMunicipaisController)
        MyBase.New("Lista de candidatos noutros municípios", SharedFunctions.GetCodAgrupamento(),
                   "Ano letivo " & SharedFunctions.GetAnoLetivoCentral() & "/" & (SharedFunctions.GetAnoLetivoCentral() + 1),
                   {"Nome do aluno", "Encarregado de educação", "N.º de identificação", "Preferência", "Agrupamento", "Município"},
                   {190, 170, 100, 70, 160, 80})
        AddSeccao("Candidaturas para outros municípios", Linhas(controller.CandidaturasParaFora))
        AddSeccao("Candidaturas de outros municípios", Linhas(controller.CandidaturasDeFora))
    End Sub

    Private Shared Function Linhas(candidaturas As List(Of CandidaturasInterMunicipais)) As IEnumerable(Of String())
        Return candidaturas.OrderBy(Function(c) c.NomeAluno).Select(Function(c) New String() {c.NomeAluno, c.NomeEncarregado, c.NrsIdetificacao, c.OrdemPreferencia & ".ª", c.AgrupamentoFora, c.MunicipioFora})
    End Function
End Class
