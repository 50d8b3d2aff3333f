Imports CentralMatriculas
Imports InovarSisoDal.CentralCandidaturas

' Jobs 15 to 17: the lists as MenuCM makes them (Print, then its handler of PodesImprimir reads the
' PDF), read back with pdftotext.
Public Class ListagensTests

    Private Const Agrupamento As Integer = 152000

    Public Sub New()
        Sessao(Agrupamento)
        Insere("Agrupamentos_MISI", "Cod_Agrupamento", Agrupamento, "Nome_Agrupamento", "Agrupamento de Escolas da Luz")
    End Sub

    ''' <summary>Prints as MenuCM does (the handler attached after Print) and gives the PDF's text once PodesImprimir came.</summary>
    Private Shared Function Imprime(lista As EnsinoBasico.ListaPdf) As String
        Dim pdf As Byte() = Nothing
        lista.Print(False)
        AddHandler lista.PodesImprimir, Sub() pdf = lista.PDF
        Dim limite = Date.Now.AddSeconds(10)
        While pdf Is Nothing AndAlso Date.Now < limite
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
        Assert.NotNull(pdf)
        Assert.Equal(".pdf", lista.Extensao)
        Dim ficheiro = IO.Path.GetTempFileName()
        IO.File.WriteAllBytes(ficheiro, pdf)
        Using p = Process.Start(New ProcessStartInfo("pdftotext", ficheiro & " -") With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Dim texto = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            IO.File.Delete(ficheiro)
            Return texto
        End Using
    End Function

    Private Shared Function Cand(nome As String, ParamArray linhas As CandidaturaLinha()) As CandidaturaCab
        Dim c = Candidatura("CC " & nome.Length & nome(0), nome, linhas)
        c.NeeReduzTurma = True
        Return c
    End Function

    Private Shared Function Opcao(agrupamento As Integer, escola As String, ordem As Integer) As CandidaturaLinha
        Dim l = Linha(agrupamento, 1, 5, ordem)
        l.NomeEscola = escola
        l.NomeCurso = "Básico"
        Return l
    End Function

    <Fact>
    Public Sub ListaRedutoresUmaLinhaPorCandidatoEmPaginasSeguidas()
        Dim l = Enumerable.Range(1, 45).Select(Function(i) Cand("Aluno " & i.ToString("00"), Opcao(Agrupamento, "EB da Luz", 2), Opcao(999, "EB de Fora", 1))).ToList()

        Dim texto = Imprime(New EnsinoBasico.MLR(l, Agrupamento, "1.º Ano"))

        Assert.Contains("Lista de candidatos redutores de turma", texto)
        Assert.Contains("Agrupamento 152000 - Agrupamento de Escolas da Luz | 1.º Ano", texto)
        Assert.Contains("2.ª EB da Luz - Básico", texto)
        Assert.DoesNotContain("EB de Fora", texto)
        ' Two pages, every candidate listed.
        Assert.Equal(2, texto.Split(ChrW(12)).Count(Function(p) p.Trim() <> ""))
        Assert.All(l, Sub(c) Assert.Contains(c.NomeAluno, texto))
    End Sub

    <Fact>
    Public Sub ListaCandidatosComAsOpcoesEscolhidas()
        Dim portal = Cand("Ana Portal", Opcao(Agrupamento, "EB da Luz", 1), Opcao(999, "EB de Fora", 2))
        portal.ImportadaDoPortal = True
        portal.CandidaturaTardia = True
        Dim l = New List(Of CandidaturaCab) From {portal, Cand("Rui Continua", Opcao(Agrupamento, "EB do Sol", 1), Opcao(Agrupamento, "EB da Luz", 2))}
        Dim opcoes As Boolean() = Nothing
        Dim texto As String = Nothing

        NoDialogo(Of JOpcoesListagemCandidatos)(
            Sub()
                Dim fr As New JOpcoesListagemCandidatos()
                fr.Populate(Sub(doPortal, deContinuacao, de1Opcao, excluirTardia, incluirColunaTardia)
                                opcoes = {doPortal, deContinuacao, de1Opcao, excluirTardia, incluirColunaTardia}
                                texto = Imprime(New EnsinoBasico.MLC(l, Agrupamento, "1.º Ano", incluirColunaTardia))
                            End Sub)
                fr.ShowDialog()
            End Sub,
            Sub(f)
                f.ckbColunaTardia.Checked = True
                f.btnImprimir.PerformClick()
            End Sub)

        Assert.Equal({True, True, False, False, True}, opcoes)
        ' One part per offer of the group, its candidates by preference.
        Assert.Contains("EB da Luz - Básico", texto)
        Assert.Contains("EB do Sol - Básico", texto)
        Assert.DoesNotContain("EB de Fora", texto)
        Assert.True(texto.IndexOf("Ana Portal") < texto.IndexOf("Rui Continua"))
        Assert.Equal(3, texto.Split({"Rui Continua"}, StringSplitOptions.None).Length)
        Assert.Contains("Tardia", texto)
        Assert.Contains("Portal", texto)
        Assert.Contains("Continuação", texto)
        Assert.DoesNotContain("Tardia", Imprime(New EnsinoBasico.MLC(l, Agrupamento, "1.º Ano", False)))
    End Sub

    <Fact>
    Public Sub ListaIntermunicipaisComQuemSaiEQuemEntra()
        Insere("Concelhos_MISI", "CodConc", "0106", "Concelho", "Lisboa")
        Dim sai = Candidatura("CC 1", "Ana Sai", Linha(Agrupamento, 1, 5, 1), Linha(171000, 2, 5, 2))
        sai.LinhasCandidatura(1).CodigoMunicipio = 106
        Dim entra = Candidatura("CC 2", "Rui Entra", Linha(171000, 2, 5, 1), Linha(Agrupamento, 1, 5, 2))
        entra.LinhasCandidatura(0).CodigoMunicipio = 106
        Dim x As New CandidaturasInterMunicipaisController(New List(Of CandidaturaCab) From {sai, entra}, Municipio, Agrupamento)

        Dim texto = Imprime(New MLIM(x))

        Assert.Contains("Lista de candidatos noutros municípios", texto)
        Assert.Contains("Ano letivo " & AnoLetivoCentral & "/" & (AnoLetivoCentral + 1), texto)
        Dim paraFora = texto.IndexOf("Candidaturas para outros municípios")
        Dim deFora = texto.IndexOf("Candidaturas de outros municípios")
        Assert.InRange(texto.IndexOf("Ana Sai"), paraFora, deFora)
        Assert.True(texto.IndexOf("Rui Entra") > deFora)
        Assert.Contains("Lisboa", texto)
    End Sub

End Class
