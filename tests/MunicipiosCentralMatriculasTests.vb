Imports System.IO
Imports ClosedXML.Excel
Imports CentralMatriculas
Imports InovarSisoDal.CentralCandidaturas

' The candidates tab as MenuCM shows it, on the 1st year (code 5)
' of the group's portal and manual applications.
Public Class MunicipiosCentralMatriculasTests
    Implements IDisposable

    Private Const Agrupamento As Integer = 172360
    ''' <summary>
    ''' Lines in Outro make second options outside the group.
    ''' </summary>
    Private Const Outro As Integer = 172361
    Private ReadOnly janela As New Form
    Private ReadOnly ctrl As New MunicipiosCentralMatriculas With {.Dock = DockStyle.Fill}
    ''' <summary>
    ''' ofertas is filled by the callback given to Populate.
    ''' </summary>
    Private ofertas As List(Of Municipio.EscolaECursoParaCombo)

    Public Sub New()
        Sessao(Agrupamento)
        Insere("Escolas_MISI", "Cod_Escola", 3601, "Nome", "Escola Básica do Monte", "Agrup_Id", Agrupamento)
        Insere("Escolas_MISI", "Cod_Escola", 3602, "Nome", "Escola Básica do Vale", "Agrup_Id", Agrupamento)
        Insere("CentralCursos", "Codigo", 7, "Nome", "Ensino Básico", "AnoCurricularInicial", 5, "AnoCurricularFinal", 13)
        ' A validated line gives Ana's row the MediumAquamarine color.
        Dim validada = LinhaDe(Agrupamento, 3601, 1)
        validada.Validada = True
        Dim ana = Candidatura("172360001", "Ana Luz", validada)
        ana.IdMatriculaDoPortal = "P-172360"
        Dim comIrmaos = LinhaDe(Agrupamento, 3601, 1)
        comIrmaos.TemIrmaosNaEscola = True
        comIrmaos.NomesIrmaos = "Rui"
        ' Bia's first option is in this group, with a sibling, and her second is in Outro. Being
        ' excluded, she is expected in LightPink.
        Dim bia = Candidatura("172360002", "Bia Araujo Ribeiro", comIrmaos, LinhaDe(Outro, 3699, 2))
        bia.IdMatriculaDoPortal = "P-172361"
        bia.NomeEncEduc = "Rosa Ribeiro"
        bia.ExcluidaDaSeriacao = True
        bia.NEEDeclarado = True
        ' Caio's first option is outside, so his row must show the group's 2nd option. As a manual
        ' application it is yellow.
        Dim caio = Candidatura("172360003", "Caio Manual", LinhaDe(Outro, 3699, 1), LinhaDe(Agrupamento, 3602, 2))
        caio.CandidaturaManual = True
        ' Neither from the portal nor manual: not listed.
        Envia(ana, bia, caio, Candidatura("172360004", "Duarte Outro", LinhaDe(Agrupamento, 3601, 1)))
        CentralCandidaturasService.EnviaCandidaturas(Municipio, AnoLetivoCentral, Agrupamento, New LogCandidaturas With {.CodAnoCurricular = 5, .AnoLetivo = AnoLetivoCentral.ToString()}, "api/candidaturas/RecebeLog", "teste")
        janela.Controls.Add(ctrl)
        janela.Show()
        ' The callback saves the list of offers for the offers test.
        ctrl.Populate(AnoLetivoCentral, 5, "5.º ano", Sub(l) ofertas = l)
        ctrl.cmbAno_SelectedValueChanged(5, "5.º ano")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        FechaMensagens()
        janela.Dispose()
    End Sub

    Private Function Nomes() As String()
        Return ctrl.dgMatriculas.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells(ctrl.dgtNome.Index).Value)).ToArray()
    End Function

    Private Function Fila(nome As String) As DataGridViewRow
        Return ctrl.dgMatriculas.Rows.Cast(Of DataGridViewRow).Single(Function(r) CStr(r.Cells(ctrl.dgtNome.Index).Value) = nome)
    End Function

    <Fact>
    Public Sub ListaAsCandidaturasDoPortalEManuaisComAsCoresEOsFiltros()
        Assert.Equal({"Ana Luz", "Bia Araujo Ribeiro", "Caio Manual"}, Nomes())
        Assert.Equal("N.º de candidatos: 3", ctrl.Label6.Text)
        Assert.Equal({"P-172360", "1ª Opção - EB do Monte", "Básico"}, {Fila("Ana Luz").Cells(ctrl.dgtPortal.Index).Value, Fila("Ana Luz").Cells(ctrl.dgtEscola.Index).Value, Fila("Ana Luz").Cells(ctrl.dgtCurso.Index).Value})
        Assert.Equal("2ª Opção - EB do Vale", Fila("Caio Manual").Cells(ctrl.dgtEscola.Index).Value)
        ' The colors in row order are validated Ana, excluded Bia, then manual Caio.
        Assert.Equal({Color.MediumAquamarine, Color.LightPink, Color.Yellow}, ctrl.dgMatriculas.Rows.Cast(Of DataGridViewRow).Select(Function(r) r.DefaultCellStyle.BackColor))
        ' A click selects the pupil's whole row.
        ctrl.dgMatriculas.CurrentCell = Fila("Bia Araujo Ribeiro").Cells(ctrl.dgtNome.Index)
        ' Setting the current cell must leave exactly one row selected, Bia's.
        Assert.Equal(Fila("Bia Araujo Ribeiro").Index, Assert.Single(ctrl.dgMatriculas.SelectedRows.Cast(Of DataGridViewRow)).Index)

        ' The filter values start at 1, so filter n uses esperados(n - 1).
        Dim esperados = {({"Bia Araujo Ribeiro", "Caio Manual"}), ({"Bia Araujo Ribeiro"}), ({"Bia Araujo Ribeiro"}), ({"Ana Luz"})}
        For filtro = 1 To 4
            ctrl.cmbFiltros.SelectedValue = filtro
            Assert.Equal(esperados(filtro - 1), Nomes())
        Next
    End Sub

    <Fact>
    Public Sub AsOfertasSaoAsPrimeirasEscolasDoAgrupamentoEFiltram()
        ' The offers are sorted because their order is not fixed. Each entry joins school and
        ' course with an en dash.
        Assert.Equal({"Escola Básica do Monte – Ensino Básico", "Escola Básica do Vale – Ensino Básico"}, ofertas.Select(Function(o) o.Escola & " – " & o.Curso).OrderBy(Function(s) s))
        ctrl.FiltraOferta("Escola Básica do Monte", "Ensino Básico")
        ' Caio's group line is at Vale, so he drops out.
        Assert.Equal({"Ana Luz", "Bia Araujo Ribeiro"}, Nomes())
    End Sub

    <Fact>
    Public Sub ExportaAsLinhasMostradasComOsCabecalhos()
        ' The file is deleted first, so the workbook read below is this export.
        Dim ficheiro = Path.GetFullPath(Path.Combine("downloads", "Candidaturas.xls"))
        File.Delete(ficheiro)
        ' Filter 2 leaves only Bia, so the sheet must hold the header and one row.
        ctrl.cmbFiltros.SelectedValue = 2
        ctrl.btExcel.PerformClick()
        Using livro As New XLWorkbook(New MemoryStream(File.ReadAllBytes(ficheiro)))
            Dim linhas = livro.Worksheet(1).RangeUsed().RowsUsed().Select(Function(r) r.Cells().Select(Function(c) c.GetFormattedString()).ToArray()).ToArray()
            Assert.Equal(2, linhas.Length)
            Assert.Equal({"ID portal", "Nome", "Processo", "N.º ID", "1ª Escola do agrupamento", "1º Curso", "Disciplina(s) de opção"}, linhas(0))
            ' Take(6) leaves out the option subjects column. Process is empty because Bia has no
            ' enrolment.
            Assert.Equal({"P-172361", "Bia Araujo Ribeiro", "", "172360002", "1ª Opção - EB do Monte", "Básico"}, linhas(1).Take(6))
        End Using
    End Sub

    <Fact>
    Public Sub OsIrmaosMostramOIrmaoMatriculadoSemTirarLinhasAsCandidaturas()
        Insere("D_EscolasAgrupamento", "PK_EscolaAgrupamento", 7, "CodigoEscolaMISI", "3601", "NomeEscola", "EB do Monte")
        Insere("D_NomeAnoEscolar", "PK_NomeAnoEscolar", 8, "Designacao", "3.º Ano", "NomeAbreviadoParaTurma", "3")
        Insere("M_Turma", "PK_Turma", 70, "FK_Escola", 7, "AnoLectivo", AnoLetivoCentral, "Designacao", "3A", "FK_Ano", 8)
        ' Rui Araújo Ribeiro is enrolled in 3A, and Bia declared a sibling named "Rui".
        Insere("I_IdentAluno", "PK_IdentAluno", 1, "NumeroProcesso", 501, "Nome", "Rui Araújo Ribeiro")
        Insere("M_Matricula", "PK_Matricula", 101, "FK_Aluno", 1, "FK_Turma", 70, "FK_SituacaoDaMatricula", 1)
        ' Filter 3 leaves Bia as row 0, so the edit click on row 0 opens her siblings.
        ctrl.cmbFiltros.SelectedValue = 3
        NoDialogo(Of JIrmaosGeral)(Sub() Clica(ctrl.dgMatriculas, ctrl.dgtEditar.Index, 0),
            Sub(frm)
                Dim linha = Assert.Single(frm.dgIrmaos.Rows.Cast(Of DataGridViewRow)())
                ' Cells 0, 2 and 4 hold the applicant, the declared sibling, and the enrolled
                ' pupil found as "process - name (year class; EE: )". The parent part is empty
                ' because no parent was stored.
                Assert.Equal({"Bia Araujo Ribeiro", "Rui", "501 - Rui Araújo Ribeiro (3.º Ano 3A; EE: )"}, {linha.Cells(0).Value, linha.Cells(2).Value, linha.Cells(4).Value})
            End Sub)
        ' Sorted by name, Ana has 1 line and Bia and Caio have 2 each, so the dialog removed no
        ' lines.
        Assert.Equal({1, 2, 2}, ctrl.GetCandidaturasCarregadas().OrderBy(Function(c) c.NomeAluno).Select(Function(c) c.LinhasCandidatura.Count))
        ctrl.cmbFiltros.SelectedValue = 4
        Assert.Equal({"Ana Luz"}, Nomes())
    End Sub

    <Fact>
    Public Sub OEditarAbreAFichaDaCandidatura()
        NoDialogo(Of JMunicipiosFichaDeCandidatura)(Sub() Clica(ctrl.dgMatriculas, ctrl.dgtEditar.Index, Fila("Caio Manual").Index),
            Sub(frm)
                Assert.Equal({"Caio Manual", "172360003"}, {frm.txtNomeAluno.Text, frm.txtDocIndAluno.Text})
                frm.btnGuardar.PerformClick()
            End Sub)
        ' Saved and filled again, the row still shows the group's line of the application.
        ctrl.FiltraOferta("Escola Básica do Vale", "Ensino Básico")
        Assert.Equal("2ª Opção - EB do Vale", Fila("Caio Manual").Cells(ctrl.dgtEscola.Index).Value)
    End Sub

End Class
