Imports CentralMatriculas
Imports InovarSisoDal.CentralCandidaturas

' The portal's spreadsheet import through its form: the user picks the portal's spreadsheet and the applications go to the central.
Public Class frmImportarCandidaturasPortalEscolasTests

    ''' <summary>
    ''' Used both for the session and as the Agrup_Id of school 5311, so the sheet's school belongs
    ''' to the logged-in group.
    ''' </summary>
    Private Const Agrupamento As Integer = 172311

    ''' <summary>
    ''' Writes a header row and one application row, and returns the path. The school code 5311 and
    ''' year 5 are set to match the school and course inserted by the test.
    ''' </summary>
    Private Shared Function Folha() As String
        Return GeradorCandidaturasControllerTests.EscreveFolha({
                New String() {"N Processo", "Estado Atual da Matricula", "Nome Completo Aluno", "Tipo Documento", "Nr de Documento", "Nascimento Aluno",
                              "Codigo Escola DGRHE 1", "Nome Escola 1", "Nivel Ensino 1", "Ano Tipo Grau 1"},
                New String() {"P-31", "Ativa", "Lia Mar", "Cartão de Cidadão", "31313131", "2015-03-02", "5311", "Escola Básica do Mar", "Básico", "5"}})
    End Function

    <Fact>
    Public Sub ImportaAFolhaEscolhidaEAvisaOMenu()
        Sessao(Agrupamento)
        Insere("Escolas_MISI", "Cod_Escola", 5311, "Nome", "Escola Básica do Mar", "Agrup_Id", Agrupamento)
        ' Course 3 starts at curricular year 5, which the form shows as "5.º Ano".
        Insere("CentralCursos", "Codigo", 3, "Nome", "Ensino Básico", "AnoCurricularInicial", 5, "AnoCurricularFinal", 13)
        Dim caminho = Folha()

        MenuCMTests.NoMenu(Sub(m)
                               ' Choosing option 1 in the menu's combo opens the import form
                               ' inside the dialog hook.
                               NoDialogo(Of frmImportarCandidaturasPortalEscolas)(Sub() m.cmbOpcoes.SelectedIndex = 1,
                                   Sub(f)
                                       Assert.Equal("Ano curricular: 5.º Ano", f.lblAnoCurricular.Text)
                                       ' The choose-file button opens a dialog, and
                                       ' EscolheFicheiro answers it with the sheet's path.
                                       NoDialogo(Of Form)(Sub() f.btnEscolherFicheiro.PerformClick(), Sub(d) EscolheFicheiro(d, caminho))
                                       Assert.Equal("Candidaturas enviadas com sucesso : 1", f.txtResultado.Text)
                                   End Sub)
                               ' The menu's tabs were filled again with it.
                               Assert.Contains("Lia Mar", MenuCMTests.Candidatos(m).dgMatriculas.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells(1).Value)))
                           End Sub, Agrupamento, 9)
        ' The same 9 passed to the menu is used to read the stored applications, and Lia Mar's
        ' application must be marked as imported from the portal.
        Assert.Contains(New CandidaturasController().getCandidaturas(9), Function(c) c.NomeAluno = "Lia Mar" AndAlso c.ImportadaDoPortal)
    End Sub

End Class
