Imports CentralMatriculas
Imports InovarSisoDal.CentralCandidaturas

' An offer chosen among the central's offers opens the comparator with its applications.
Public Class JSeleccaoDeCandidaturasComparacaoTests

    Private Const Agrupamento As Integer = 172300

    ''' <summary>
    ''' The school name and "Básico" make the offer text "EB da Luz - Básico". Every line has year
    ''' code 5 and course 7, and ordem is the place of this option in the application.
    ''' </summary>
    Private Shared Function Oferta(escola As Integer, nome As String, ordem As Integer, irmaos As Boolean) As CandidaturaLinha
        Dim l = Linha(Agrupamento, escola, 5, ordem)
        l.CodigoCurso = 7
        l.NomeEscola = nome
        l.NomeCurso = "Básico"
        l.TemIrmaosNaEscola = irmaos
        Return l
    End Function

    <Fact>
    Public Sub ComparaAsCandidaturasDaOfertaEscolhida()
        Sessao(Agrupamento)
        ' Ana puts EB da Luz second and Rui puts it first, so that offer has two applications with
        ' different ranks. EB do Sol is the second entry expected in cmbOfertas.
        Envia(Candidatura("CC 1", "Ana", Oferta(1001, "EB da Luz", 2, True), Oferta(1002, "EB do Sol", 1, False)),
              Candidatura("CC 2", "Rui", Oferta(1001, "EB da Luz", 1, False)))

        ' Option 6 opens the selection dialog, and NoMenu picks year 5 first so the offers are
        ' loaded.
        MenuCMTests.NoMenu(Sub(m) NoDialogo(Of JSeleccaoDeCandidaturasComparacao)(Sub() m.cmbOpcoes.SelectedIndex = 6,
            Sub(f)
                Assert.Equal(2, f.cmbOfertas.Items.Count)
                f.cmbOfertas.SelectedIndex = 0
                Assert.Equal("EB da Luz - Básico", f.cmbOfertas.Text)
                NoDialogo(Of JComparadorCandidaturas)(
                    Sub() f.btnComparar.PerformClick(),
                    Sub(c)
                        ' The columns are ordered by option rank, so Rui's 1st option comes before
                        ' Ana's 2nd even though Ana was sent first.
                        Assert.Equal({"Critérios", "CC 2 (1.ª opção)", "CC 1 (2.ª opção)"}, c.dgComparador.Columns.Cast(Of DataGridViewColumn).Select(Function(col) col.HeaderText))
                        Dim irmaos = c.dgComparador.Rows.Cast(Of DataGridViewRow).Single(Function(r) r.Cells(0).Value = "Irmãos na escola")
                        ' The columns follow the header order, so Rui (no sibling) gives "Não" and
                        ' Ana gives "Sim".
                        Assert.Equal({"Não", "Sim"}, {irmaos.Cells(1).Value, irmaos.Cells(2).Value})
                    End Sub)
            End Sub), Agrupamento, 5)
    End Sub

End Class
