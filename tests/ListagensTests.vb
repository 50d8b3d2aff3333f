Imports CentralMatriculas
Imports InovarSisoDal.CentralCandidaturas

' The lists MenuCM's options print from the year's applications, read back from the
' downloads folder with pdftotext.
Public Class ListagensTests

    ''' <summary>
    ''' The group code is printed in the list header checked below, as "Agrupamento 152000 - …".
    ''' </summary>
    Private Const Agrupamento As Integer = 152000

    ''' <summary>
    ''' xUnit builds a new instance for each test, so these names are inserted before every test. EB
    ''' de Fora belongs to group 999, which lets each test check that outside schools are left out.
    ''' </summary>
    Public Sub New()
        Sessao(Agrupamento)
        Insere("Agrupamentos_MISI", "Cod_Agrupamento", Agrupamento, "Nome_Agrupamento", "Agrupamento de Escolas da Luz")
        Insere("Escolas_MISI", "Cod_Escola", 1521, "Nome", "EB da Luz", "Agrup_Id", Agrupamento)
        Insere("Escolas_MISI", "Cod_Escola", 1522, "Nome", "EB do Sol", "Agrup_Id", Agrupamento)
        Insere("Escolas_MISI", "Cod_Escola", 9991, "Nome", "EB de Fora", "Agrup_Id", 999)
        ' Course code 3 is the one Opcao puts on every line, so printed offers read "<school> -
        ' Básico".
        Insere("CentralCursos", "Codigo", 3, "Nome", "Básico", "AnoCurricularInicial", 1, "AnoCurricularFinal", 16)
    End Sub

    ''' <summary>
    ''' Picks the option in MenuCM (its dialog of options worked by opcoes) and gives the text of the
    ''' PDF it sends to the downloads folder once PodesImprimir came through the message loop.
    ''' </summary>
    Private Shared Function Imprime(m As MenuCM, indice As Integer, nome As String, Optional opcoes As Action(Of JOpcoesListagemCandidatos) = Nothing) As String
        ' The path is made absolute so the wait loop and pdftotext look at the same file.
        Dim ficheiro = IO.Path.GetFullPath(IO.Path.Combine(Configuration.ConfigurationManager.AppSettings("DownloadsFolder"), nome & ".pdf"))
        ' The file is removed first, so the wait below ends only when this print writes a new one.
        IO.File.Delete(ficheiro)
        If opcoes Is Nothing Then
            m.cmbOpcoes.SelectedIndex = indice
        Else
            ' NoDialogo catches the options dialog that the option opens, and opcoes must press
            ' print inside it.
            NoDialogo(Sub() m.cmbOpcoes.SelectedIndex = indice, opcoes)
        End If
        ' The loop polls for up to ten seconds. Application.DoEvents lets queued messages run, so
        ' the print can take place on this thread, and the short sleep keeps the loop from
        ' spinning hot.
        Dim limite = Date.Now.AddSeconds(10)
        While Not IO.File.Exists(ficheiro) AndAlso Date.Now < limite
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
        ' The test fails here if the deadline passed without a file.
        Assert.True(IO.File.Exists(ficheiro))
        ' The "-" argument makes pdftotext write the text to standard output. UseShellExecute must
        ' be False for that output to be redirected.
        Using p = Process.Start(New ProcessStartInfo("pdftotext", ficheiro & " -") With {.UseShellExecute = False, .RedirectStandardOutput = True})
            ' The output is read to the end before WaitForExit, so a full output pipe cannot stall
            ' the child process.
            Dim texto = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            ' The PDF is deleted so that a second Imprime with the same name starts with no file.
            IO.File.Delete(ficheiro)
            Return texto
        End Using
    End Function

    ''' <summary>A manual application (so the candidates tab lists it) of a pupil who reduces the class.</summary>
    Private Shared Function Cand(nome As String, ParamArray linhas As CandidaturaLinha()) As CandidaturaCab
        ' The document number comes from the name without spaces, for example "Aluno 07" gives "CC
        ' Aluno07", so every candidate gets a distinct one.
        Dim c = Candidatura("CC " & nome.Replace(" ", ""), nome, linhas)
        c.NeeReduzTurma = True
        c.CandidaturaManual = True
        Return c
    End Function

    ''' <summary>
    ''' ano defaults to code 5, the year of most lists here. Course 3 matches the course inserted in
    ''' the constructor.
    ''' </summary>
    Private Shared Function Opcao(agrupamento As Integer, escola As Integer, ordem As Integer, Optional ano As Integer = 5) As CandidaturaLinha
        Dim l = Linha(agrupamento, escola, ano, ordem)
        l.CodigoCurso = 3
        Return l
    End Function

    <Fact>
    Public Sub ListaRedutoresUmaLinhaPorCandidatoEmPaginasSeguidas()
        ' This builds 45 candidates, each with an outside school as 1st option and EB da Luz as
        ' 2nd. The "00" format keeps one name from being part of another ("Aluno 1" would be found
        ' inside "Aluno 10"), so the per-name Contains check below is meaningful.
        Dim l = Enumerable.Range(1, 45).Select(Function(i) Cand("Aluno " & i.ToString("00"), Opcao(Agrupamento, 1521, 2), Opcao(999, 9991, 1))).ToArray()
        Envia(l)
        Dim texto As String = Nothing

        ' Option 3 prints the list of class reducers for year code 5.
        MenuCMTests.NoMenu(Sub(m) texto = Imprime(m, 3, "ListaDeCandidatosRedutores"), Agrupamento, 5)

        Assert.Contains("Lista de candidatos redutores de turma", texto)
        Assert.Contains("Agrupamento 152000 - Agrupamento de Escolas da Luz | 1.º Ano", texto)
        ' The rank is "2.ª" because this group's line is each candidate's second option.
        Assert.Contains("2.ª EB da Luz - Básico", texto)
        Assert.DoesNotContain("EB de Fora", texto)
        ' Two pages, every candidate listed.
        Assert.Equal(2, texto.Split(ChrW(12)).Count(Function(p) p.Trim() <> ""))
        Assert.All(l, Sub(c) Assert.Contains(c.NomeAluno, texto))
    End Sub

    <Fact>
    Public Sub ListaCandidatosComAsOpcoesEscolhidas()
        ' The 5th year (code 9): the other lists' applications are of the 1st.
        Dim portal = Cand("Ana Portal", Opcao(Agrupamento, 1521, 1, 9), Opcao(999, 9991, 2, 9))
        portal.ImportadaDoPortal = True
        portal.IdMatriculaDoPortal = "P-152"
        portal.CandidaturaTardia = True
        ' Rui lists both of the group's schools, 1522 first and 1521 second, so he must appear
        ' under each offer.
        Envia(portal, Cand("Rui Continua", Opcao(Agrupamento, 1522, 1, 9), Opcao(Agrupamento, 1521, 2, 9)))
        Dim texto As String = Nothing
        Dim semColuna As String = Nothing

        ' The boxes left as they open (portal and continuation, every option, late ones too), with the late column.
        MenuCMTests.NoMenu(Sub(m)
                               ' The first print checks the late-application column before
                               ' printing.
                               texto = Imprime(m, 4, "ListaDeCandidatos", Sub(f)
                                                                              f.ckbColunaTardia.Checked = True
                                                                              f.btnImprimir.PerformClick()
                                                                          End Sub)
                               ' The second print leaves the boxes as they open, to show the
                               ' column depends on the checkbox.
                               semColuna = Imprime(m, 4, "ListaDeCandidatos", Sub(f) f.btnImprimir.PerformClick())
                           End Sub, Agrupamento, 9)

        ' One part per offer of the group, its candidates by preference.
        Assert.Contains("EB da Luz - Básico", texto)
        Assert.Contains("EB do Sol - Básico", texto)
        Assert.DoesNotContain("EB de Fora", texto)
        ' Under EB da Luz, Ana's 1st option must come before Rui's 2nd.
        Assert.True(texto.IndexOf("Ana Portal") < texto.IndexOf("Rui Continua"))
        ' Splitting on a name gives one more piece than it has matches, so 3 pieces means Rui is
        ' printed twice, once per offer.
        Assert.Equal(3, texto.Split({"Rui Continua"}, StringSplitOptions.None).Length)
        Assert.Contains("Tardia", texto)
        Assert.Contains("Portal", texto)
        Assert.Contains("Continuação", texto)
        ' Ana is still late here, so the missing word shows the column comes from the checkbox,
        ' not from the flag alone.
        Assert.DoesNotContain("Tardia", semColuna)
    End Sub

    <Fact>
    Public Sub ListaIntermunicipaisComQuemSaiEQuemEntra()
        ' The municipality code is stored as text "0106", while the lines hold the number 106. The
        ' "Lisboa" check expects the list to match the two.
        Insere("Concelhos_MISI", "CodConc", "0106", "Concelho", "Lisboa")
        ' Ana leaves: her first option is in this group and her second is in group 171000. Rui is
        ' the reverse, coming in from 171000.
        Dim sai = Candidatura("CC 1", "Ana Sai", Linha(Agrupamento, 1, 5, 1), Linha(171000, 2, 5, 2))
        ' Index 1 is the second line passed to Candidatura, the one outside the group.
        sai.LinhasCandidatura(1).CodigoMunicipio = 106
        Dim entra = Candidatura("CC 2", "Rui Entra", Linha(171000, 2, 5, 1), Linha(Agrupamento, 1, 5, 2))
        entra.LinhasCandidatura(0).CodigoMunicipio = 106
        sai.CandidaturaManual = True
        entra.CandidaturaManual = True
        Envia(sai, entra)
        Dim texto As String = Nothing

        MenuCMTests.NoMenu(Sub(m) texto = Imprime(m, 5, "ListaDeCandidatosNoutrosMunicipios"), Agrupamento, 5)

        Assert.Contains("Lista de candidatos noutros municípios", texto)
        Assert.Contains("Ano letivo " & AnoLetivoCentral & "/" & (AnoLetivoCentral + 1), texto)
        Dim paraFora = texto.IndexOf("Candidaturas para outros municípios")
        Dim deFora = texto.IndexOf("Candidaturas de outros municípios")
        ' Ana must fall between the two headings, that is, in the section for applications to
        ' other municipalities.
        Assert.InRange(texto.IndexOf("Ana Sai"), paraFora, deFora)
        Assert.True(texto.IndexOf("Rui Entra") > deFora)
        Assert.Contains("Lisboa", texto)
    End Sub

End Class
