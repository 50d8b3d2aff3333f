Imports CentralMatriculas

' The siblings view that the candidates tab opens under the quick filter "irmãos".
Public Class JIrmaosGeralTests

    Private Const Agrupamento As Integer = 172254
    Private Const Escola As Integer = 345678

    <Fact>
    Public Sub MostraOIrmaoMatriculadoNaEscola()
        Sessao(Agrupamento)
        Insere("D_EscolasAgrupamento", "PK_EscolaAgrupamento", 7, "CodigoEscolaMISI", Escola.ToString(), "NomeEscola", "EB da Luz")
        Insere("D_NomeAnoEscolar", "PK_NomeAnoEscolar", 8, "Designacao", "3.º Ano", "NomeAbreviadoParaTurma", "3")
        ' The sibling's class is in the current year, at school row 7 with year name "3.º Ano".
        Insere("M_Turma", "PK_Turma", 70, "FK_Escola", 7, "AnoLectivo", AnoLetivoCentral, "Designacao", "3A", "FK_Ano", 8)
        Insere("I_IdentAluno", "PK_IdentAluno", 1, "NumeroProcesso", 501, "Nome", "Rui Araújo Ribeiro")
        ' Rui, process 501, enrolled with situation 1. He is the sibling expected in the row.
        Insere("M_Matricula", "PK_Matricula", 101, "FK_Aluno", 1, "FK_Turma", 70, "FK_SituacaoDaMatricula", 1)

        Dim comIrmaos = Linha(Agrupamento, Escola, 5)
        comIrmaos.TemIrmaosNaEscola = True
        comIrmaos.NomesIrmaos = "Rui"
        comIrmaos.NomeEscola = "EB da Luz"
        ' The second preference names no siblings, so it gets no row.
        Dim candidatura = Central.Candidatura("234567890", "Ana Araujo Ribeiro", comIrmaos, Linha(Agrupamento, 345679, 5, 2))
        candidatura.NomeEncEduc = "Rosa Ribeiro"

        NoDialogo(Of JIrmaosGeral)(
            Sub()
                ' Using disposes the form once ShowDialog returns after NoDialogo closes it.
                Using frm As New JIrmaosGeral
                    frm.Populate({candidatura}.ToList())
                    frm.ShowDialog()
                End Using
            End Sub,
            Sub(frm)
                Dim linha = Assert.Single(frm.dgIrmaos.Rows.Cast(Of DataGridViewRow)())
                ' The candidate's name, the school name set on the line, and the siblings' names
                ' as written on the line.
                Assert.Equal({"Ana Araujo Ribeiro", "EB da Luz", "Rui"}, {linha.Cells(0).Value, linha.Cells(1).Value, linha.Cells(2).Value})
                ' Process number, name, year name and class of the enrolled sibling. The guardian
                ' part is empty because no guardian row was inserted.
                Assert.Equal("501 - Rui Araújo Ribeiro (3.º Ano 3A; EE: )", linha.Cells(4).Value)
            End Sub)
    End Sub

End Class
