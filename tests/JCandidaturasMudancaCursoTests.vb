Imports CentralMatriculas

' A secondary pupil's course-change application, made in the form the candidates tab opens.
Public Class JCandidaturasMudancaCursoTests

    Private Const Agrupamento As Integer = 172254

    Public Sub New()
        Sessao(Agrupamento)
        ' The session year is set one behind the central's year. That matches the AnoLectivo of
        ' class 120, where the pupil is enrolled.
        SessionHelper.AnoLetivo = AnoLetivoCentral - 1
        Insere("Escolas_MISI", "Cod_Escola", 5101, "Nome", "Escola Secundária do Vale", "Agrup_Id", Agrupamento)
        Insere("D_EscolasAgrupamento", "PK_EscolaAgrupamento", 12, "CodigoEscolaMISI", 5101, "NomeEscola", "ES do Vale", "Activa", True)
        Insere("CentralCursos", "Codigo", 301, "Nome", "Ciências e Tecnologias", "AnoCurricularInicial", 14, "AnoCurricularFinal", 16)
        Insere("CentralCursos", "Codigo", 302, "Nome", "Línguas e Humanidades", "AnoCurricularInicial", 14, "AnoCurricularFinal", 16)
        Insere("I_IdentAluno", "PK_IdentAluno", 13, "NumeroProcesso", 1300, "Nome", "Marta Curso", "NFiscal", 345678912, "Nascimento", New Date(2008, 1, 9))
        ' The pupil's current course maps to course 301. The test changes it to 302.
        Insere("M_Curso", "PK_Curso", 30, "Codigo_Interno", 301)
        Insere("M_Turma", "PK_Turma", 120, "FK_Escola", 12, "AnoLectivo", AnoLetivoCentral - 1, "Designacao", "10A", "FK_Curso", 30)
        Insere("M_Matricula", "PK_Matricula", 1300, "FK_Aluno", 13, "FK_Turma", 120, "FK_SituacaoDaMatricula", 1)
    End Sub

    ''' <summary>
    ''' Loads process 1300 into the form before acao runs. The Finally closes message windows even
    ''' when an assertion in acao fails.
    ''' </summary>
    Private Sub NoFormulario(abre As Action, acao As Action(Of JCandidaturasMudancaCurso))
        NoDialogo(Of JCandidaturasMudancaCurso)(abre,
            Sub(frm)
                Try
                    frm.txtProcesso.Text = "1300"
                    frm.btnCarregar.PerformClick()
                    acao(frm)
                Finally
                    FechaMensagens()
                End Try
            End Sub)
    End Sub

    <Fact>
    Public Sub ACandidaturaChegaACentral()
        ' The candidates tab of the 10th year, as MenuCM shows it for Inovar's users.
        CentralCandidaturasService.EnviaCandidaturas(Municipio, AnoLetivoCentral, Agrupamento, New InovarSisoDal.CentralCandidaturas.LogCandidaturas With {.CodAnoCurricular = 14, .AnoLetivo = AnoLetivoCentral.ToString()}, "api/candidaturas/RecebeLog", "teste")
        ' Inovar is set only while the tab is populated and the year is chosen, and it is reset
        ' before the form opens.
        SessionHelper.Inovar = True
        ' The control is hosted in a shown form so its buttons are visible, which PerformClick
        ' needs before it raises a click.
        Dim janela As New Form
        Dim ctrl As New MunicipiosCentralMatriculas
        janela.Controls.Add(ctrl)
        janela.Show()
        ctrl.Populate(AnoLetivoCentral, 14, "10.º ano", Sub(l) Return)
        ' Runs the year-change handler directly with year 14 instead of going through the combo
        ' box.
        ctrl.cmbAno_SelectedValueChanged(14, "10.º ano")
        SessionHelper.Inovar = False
        NoFormulario(Sub() ctrl.btnNovasCandidaturas.PerformClick(),
            Sub(frm)
                Assert.Equal("Marta Curso", frm.lblAluno.Text)
                frm.cmbCurso.SelectedValue = 302
                frm.txtDisciplinas.Text = "Geografia A, Economia A"
                frm.btnEnviar.PerformClick()
                Assert.Equal({"Candidaturas enviadas com sucesso : 1"}, Mensagens())
            End Sub)
        janela.Dispose()

        Dim naCentral = New CandidaturasController().getCandidaturas(14).Single(Function(c) c.NumeroDeIdentificacao = "345678912")
        ' The course change produces exactly one preference line.
        Dim linha = Assert.Single(naCentral.LinhasCandidatura)
        Assert.Equal({"302", "Línguas e Humanidades", "5101", "Geografia A, Economia A"}, {linha.CodigoCurso.ToString(), linha.NomeCurso, linha.CodigoEscola.ToString(), linha.Disciplinas})
    End Sub

    <Fact>
    Public Sub RecusaUmAlunoQueJaEstaNaLista()
        NoFormulario(Sub()
                         Dim frm As New JCandidaturasMudancaCurso
                         ' The pupil's tax number is already in the list passed in, so loading
                         ' process 1300 must be refused.
                         frm.PopulateForm({"345678912"}.ToList())
                         frm.ShowDialog()
                     End Sub,
            Sub(frm)
                Assert.Equal({"O aluno já tem uma candidatura na lista."}, Mensagens())
                ' After the refusal the send button stays disabled.
                Assert.False(frm.btnEnviar.Enabled)
            End Sub)
    End Sub

End Class
