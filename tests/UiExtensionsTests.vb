Imports CentralMatriculas

' The shortened school and course names that the grids and the offers combo show.
Public Class UiExtensionsTests

    <Fact>
    Public Sub EncurtaNomesDeEscolasECursos()
        Assert.Equal("EB de Benfica", "Escola Básica de Benfica, Lisboa".ReduzNomeEscolaMunicipio("Lisboa"))
        Assert.Equal("JI do Sol, Sintra", "Jardim de Infância do Sol, Sintra".ReduzNomeEscolaMunicipio("Lisboa"))
        Assert.Equal("ES Camões", "Escola Secundária Camões".ReduzNomeEscolaMunicipio("Lisboa"))
        Assert.Equal("Ciências e Tecnologias", "Ensino Secundário, Ciências e Tecnologias".ReduzNomeCursoMunicipio())
        Assert.Equal("Básico", "Ensino Básico".ReduzNomeCursoMunicipio())
        Assert.Equal("1.º Ciclo", "1.º Ciclo do Ensino Básico".ReduzNomeCursoMunicipio())
    End Sub

End Class
