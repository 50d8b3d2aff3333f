''' <summary>
''' One application with a preference outside the municipality next to a preference of this group,
''' as the list of candidates in other municipalities shows it.
''' </summary>
Public Class CandidaturasInterMunicipais
    Public Property NomeAluno As String
    Public Property NomeEncarregado As String
    Public Property NrsIdetificacao As String
    Public Property OrdemPreferencia As String
    Public Property AgrupamentoFora As String
    Public Property MunicipioFora As String
End Class
