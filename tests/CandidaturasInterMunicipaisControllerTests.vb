Imports CentralMatriculas
Imports InovarSisoDal.CentralCandidaturas

' The applications that cross the municipality's border next to this group.
Public Class CandidaturasInterMunicipaisControllerTests

    ''' <summary>
    ''' Shadows Central.Municipio (1105) within this class, so 1106 is the municipality treated as
    ''' inside.
    ''' </summary>
    Private Const Municipio As Integer = 1106
    Private Const Agrupamento As Integer = 152000

    ''' <summary>
    ''' Only Prepara runs and no session is set; the controller is given the municipality and group
    ''' in its constructor.
    ''' </summary>
    Public Sub New()
        Prepara()
        Insere("Agrupamentos_MISI", "Cod_Agrupamento", 171000, "Nome_Agrupamento", "Agrupamento de Escolas de Sintra")
        ' The code "0106" is text with a leading zero, while lines carry the number 106. The test
        ' expects that line's municipality to be named "Lisboa".
        Insere("Concelhos_MISI", "CodConc", "0106", "Concelho", "Lisboa")
        Insere("Concelhos_MISI", "CodConc", "1106", "Concelho", "Lisboa Norte")
    End Sub

    ''' <summary>
    ''' Shadows Central.Candidatura. The identifier is "CC " plus the name's length ("Ana Sai" gives
    ''' "CC 7"), and each line's preference order is its position plus one.
    ''' </summary>
    Private Shared Function Candidatura(nome As String, ParamArray linhas As (Municipio As Integer, Agrupamento As Integer)()) As CandidaturaCab
        Dim cab As New CandidaturaCab With {.NomeAluno = nome, .NomeEncEduc = "EE de " & nome, .NumeroDeIdentificacao = "CC " & nome.Length}
        For i = 0 To linhas.Length - 1
            cab.LinhasCandidatura.Add(New CandidaturaLinha With {.OrdemPreferencia = i + 1, .CodigoMunicipio = linhas(i).Municipio, .CodigoAgrupamento = linhas(i).Agrupamento})
        Next
        Return cab
    End Function

    <Fact>
    Public Sub SeparaQuemSaiDeQuemEntraPelaOrdemDasPreferencias()
        ' Ana's first choice is inside and her second outside, so she goes out at preference 2.
        ' Rui's first choice (group 999, municipality 0) is outside and his second inside, so he
        ' comes in at preference 1. Eva's single inside choice keeps her out of both lists.
        Dim candidaturas = New List(Of CandidaturaCab) From {
            Candidatura("Ana Sai", (Municipio, Agrupamento), (106, 171000)),
            Candidatura("Rui Entra", (0, 999), (Municipio, Agrupamento)),
            Candidatura("Eva Fica", (Municipio, Agrupamento))}

        Dim controller As New CandidaturasInterMunicipaisController(candidaturas, Municipio, Agrupamento)

        Dim sai = Assert.Single(controller.CandidaturasParaFora)
        Assert.Equal({"Ana Sai", "EE de Ana Sai", "2", "Agrupamento de Escolas de Sintra", "Lisboa"}, {sai.NomeAluno, sai.NomeEncarregado, sai.OrdemPreferencia, sai.AgrupamentoFora, sai.MunicipioFora})
        Dim entra = Assert.Single(controller.CandidaturasDeFora)
        ' Group 999 has no MISI row and shows as "Agrupamento: 999"; municipality 0 has no row and
        ' shows as "Indeterminado".
        Assert.Equal({"Rui Entra", "1", "Agrupamento: 999", "Indeterminado"}, {entra.NomeAluno, entra.OrdemPreferencia, entra.AgrupamentoFora, entra.MunicipioFora})
        ' The caller's list is left whole.
        Assert.Equal(3, candidaturas.Count)
    End Sub

    <Fact>
    Public Sub SemLinhasForaDoMunicipioNaoHaListas()
        Dim controller As New CandidaturasInterMunicipaisController(New List(Of CandidaturaCab) From {Candidatura("Eva Fica", (Municipio, Agrupamento))}, Municipio, Agrupamento)

        ' When no line leaves the municipality, both lists are Nothing, not empty.
        Assert.Null(controller.CandidaturasParaFora)
        Assert.Null(controller.CandidaturasDeFora)
    End Sub

End Class
