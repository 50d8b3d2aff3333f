Imports CentralMatriculas

' A manual application, written in its dialog and sent to the central.
Public Class JAddCandidaturaTests

    Private Const Agrupamento As Integer = 172313
    ''' <summary>
    ''' Counts the AtualizaCandidaturas events raised by the dialog. Each fact gets a new instance,
    ''' so the count starts at 0.
    ''' </summary>
    Private atualizacoes As Integer

    Public Sub New()
        Sessao(Agrupamento)
        Insere("D_EscolasAgrupamento", "CodigoEscolaMISI", 5313, "NomeEscola", "Escola Básica do Vale", "Activa", 1)
        Insere("CentralCursos", "Codigo", 3, "Nome", "Ensino Básico", "AnoCurricularInicial", 5, "AnoCurricularFinal", 13)
    End Sub

    ''' <summary>Opens the dialog as MenuCM.NovaCandidatura does and works in it.</summary>
    Private Sub NaNovaCandidatura(acao As Action(Of JAddCandidatura))
        ' Opens the dialog directly rather than through the menu. ShowDialog blocks until
        ' NoDialogo's action has run and the dialog is closed.
        NoDialogo(Of JAddCandidatura)(Sub()
                                          Dim f As New JAddCandidatura()
                                          f.Populate(9)
                                          AddHandler f.AtualizaCandidaturas, Sub() atualizacoes += 1
                                          f.ShowDialog()
                                      End Sub,
            Sub(f)
                acao(f)
                ' Closes the message windows acao leaves open, so none survive into the next test.
                FechaMensagens()
            End Sub)
    End Sub

    <Fact>
    Public Sub EnviaACandidaturaComAsPreferencias()
        MenuCMTests.NoMenu(Sub(m)
                               ' Selecting option 8 in the menu's combo is what opens the dialog
                               ' here.
                               NoDialogo(Of JAddCandidatura)(Sub() m.cmbOpcoes.SelectedIndex = 8,
                                   Sub(f)
                                       f.txtNomeAluno.Text = "Eva Vale"
                                       f.txtDocumento.Text = "CC 3131"
                                       f.txtDtnNascimento.Text = "02-03-2013"
                                       ' No school is picked before adding, so the preference
                                       ' takes the defaults: school 5313 and course 3.
                                       f.btnAdicionarPreferencia.PerformClick()
                                       f.btnEnviar.PerformClick()
                                       Assert.Equal({"Candidatura gravada com sucesso"}, Mensagens())
                                   End Sub)
                               ' The menu's tabs were filled again with it.
                               Assert.Contains("Eva Vale", MenuCMTests.Candidatos(m).dgMatriculas.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells(1).Value)))
                           End Sub, Agrupamento, 9)
        ' Reads back the manual applications prepared for year 9. Single requires that exactly one
        ' exists.
        Dim eva = CentralCandidaturasService.PreparaEEnviaCandidaturasManuaisParaEnvio(Municipio, AnoLetivoCentral, Agrupamento, {9}.ToList()).Single()
        Assert.True(eva.CandidaturaManual)
        Assert.Equal("Eva Vale", eva.NomeAluno)
        Assert.Equal("1:5313:3:" & Agrupamento, eva.LinhasCandidatura.Select(Function(l) $"{l.OrdemPreferencia}:{l.CodigoEscola}:{l.CodigoCurso}:{l.CodigoAgrupamento}").Single())
    End Sub

    <Fact>
    Public Sub RecusaSemNomeENaoAtualizaSeACentralRecusar()
        NaNovaCandidatura(Sub(f)
                              f.txtDocumento.Text = "CC 3132"
                              f.btnEnviar.PerformClick()
                              ' The first attempt has no name, so only this validation message is
                              ' shown.
                              Assert.Equal({"Tem de indicar o nome e o documento de identificação do aluno"}, Mensagens())
                              ' Clearing the messages lets the next Mensagens call see only the
                              ' message from the second attempt.
                              FechaMensagens()

                              ' Without preferences the central refuses it.
                              f.txtNomeAluno.Text = "Sem Preferências"
                              f.btnEnviar.PerformClick()
                              Assert.Equal({"Candidatura sem linhas de preferência."}, Mensagens())
                          End Sub)

        ' Neither the local refusal nor the central's refusal raised AtualizaCandidaturas.
        Assert.Equal(0, atualizacoes)
    End Sub

End Class
