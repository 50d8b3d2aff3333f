Imports InovarSisoDal.CentralCandidaturas

''' <summary>
''' The influence areas of each school of the group that the application names: the guardian's
''' residence, the guardian's work and the pupil's residence are set, complained about or removed
''' at the central; read only when the central takes no changes.
''' </summary>
Public Class JEditarAreasInfluencia

    ''' <summary>
    ''' Raised after every save, successful or not, with the same application the controller
    ''' changed.
    ''' </summary>
    Public Event AtualizaAreas(candidatura As CandidaturaCab)

    ''' <summary>Set after PopulateForm, so it is applied when the form loads.</summary>
    Public CentralPermiteEdicao As Boolean = False

    ''' <summary>
    ''' The application whose lines are shown and sent to the controller.
    ''' </summary>
    Private candidatura As CandidaturaCab

    Public Sub PopulateForm(candidatura As CandidaturaCab)
        Me.candidatura = candidatura
        ' The three combos get the same three situations, keyed by the enum's value, so
        ' SelectedValue can be compared with a line's situation.
        For Each cmb In {cmbResidenciaEE, cmbTrabalhoEE, cmbResidenciaAluno}
            Dim dt As New DataTable
            dt.SetStructure
            dt.Rows.Add(SITUACAOINFLUENCIA.NAO, "Não")
            dt.Rows.Add(SITUACAOINFLUENCIA.INFLUENTE, "Área de influência")
            dt.Rows.Add(SITUACAOINFLUENCIA.RECLAMADA, "Reclamada")
            cmb.SetDataSource(dt, "Key", "Value")
        Next
        ' One entry for each school of the group among the lines.
        cmbEscola.DisplayMember = "NomeEscola"
        ' Lines of other groups are left out. If school A is preference 1 and 3 and school B is
        ' preference 2, the list is A then B, each represented by its first line in the
        ' application.
        cmbEscola.DataSource = candidatura.LinhasCandidatura.Where(Function(x) x.CodigoAgrupamento = SharedFunctions.GetCodAgrupamento()).
            GroupBy(Function(x) x.CodigoEscola).Select(Function(g) g.First()).ToList()
    End Sub

    ''' <summary>
    ''' Runs after PopulateForm and after CentralPermiteEdicao has been set, so the combos and the
    ''' save button follow the central's permission.
    ''' </summary>
    Private Sub JEditarAreasInfluencia_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        cmbResidenciaEE.Enabled = CentralPermiteEdicao
        cmbTrabalhoEE.Enabled = CentralPermiteEdicao
        cmbResidenciaAluno.Enabled = CentralPermiteEdicao
        btnGuardar.Enabled = CentralPermiteEdicao
    End Sub

    ''' <summary>
    ''' Shows the selected school's current three situations. The combos hold integer keys, so each
    ''' enum is converted to match.
    ''' </summary>
    Private Sub cmbEscola_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbEscola.SelectedIndexChanged
        Dim linha As CandidaturaLinha = cmbEscola.SelectedItem
        If linha Is Nothing Then Return
        cmbResidenciaEE.SelectedValue = CInt(linha.SitInfluenciaMoradaResidenciaEncEduc)
        cmbTrabalhoEE.SelectedValue = CInt(linha.SitInfluenciaMoradaTrabalhoEncEduc)
        cmbResidenciaAluno.SelectedValue = CInt(linha.SitInfluenciaMoradaAluno)
    End Sub

    ''' <summary>
    ''' Only the selected school's line is saved. Each of the three situations is sent on its own.
    ''' </summary>
    Private Sub btnGuardar_Click(sender As Object, e As EventArgs) Handles btnGuardar.Click
        Dim linha As CandidaturaLinha = cmbEscola.SelectedItem
        If linha Is Nothing Then Return
        Dim controller As New CandidaturasController()
        Dim escola = linha.CodigoEscola
        Dim ano = linha.AnoCurricular
        Dim agrupamento = SharedFunctions.GetCodAgrupamento()

        ' Aplica is the left operand of each AndAlso that follows, so every situation is still
        ' sent after an earlier one fails; only the result is combined.
        Dim sucesso = Aplica(linha.SitInfluenciaMoradaResidenciaEncEduc, cmbResidenciaEE,
                             Function() controller.SetAreaDeInfluenciaResidenciaEERemoveInfluenciaDoAgrupamento(escola, ano, agrupamento, candidatura),
                             Function() controller.ReclamaAreaInfluenciaResidenciaEE(escola, ano, candidatura),
                             Function() controller.RemoveAreaInfluenciaEReclamacaoResidenciaEE(escola, ano, candidatura))
        ' Work address. A failure here turns sucesso False without skipping the pupil's residence
        ' below.
        sucesso = Aplica(linha.SitInfluenciaMoradaTrabalhoEncEduc, cmbTrabalhoEE,
                         Function() controller.SetAreaDeInfluenciaTrabalhoEERemoveInfluenciaDoAgrupamento(escola, ano, agrupamento, candidatura),
                         Function() controller.ReclamaAreaInfluenciaTrabalhoEE(escola, ano, candidatura),
                         Function() controller.RemoveAreaInfluenciaEReclamacaoTrabalhoEE(escola, ano, candidatura)) AndAlso sucesso
        sucesso = Aplica(linha.SitInfluenciaMoradaAluno, cmbResidenciaAluno,
                         Function() controller.SetAreaDeInfluenciaResidenciaAlunoRemoveInfluenciaDoAgrupamento(escola, ano, agrupamento, candidatura),
                         Function() controller.ReclamaAreaInfluenciaResidenciaAluno(escola, ano, candidatura),
                         Function() controller.RemoveAreaInfluenciaResidenciaEReclamacaoAluno(escola, ano, candidatura)) AndAlso sucesso

        ' The line's situations are not updated here; the caller refreshes from the event even
        ' when a request failed.
        RaiseEvent AtualizaAreas(candidatura)
        If Not sucesso Then EnsinoBasico.MyMsg.W("Não foi possível comunicar com a central do município")
    End Sub

    ''' <summary>Sends the situation chosen in the combo when it differs from the line's.</summary>
    Private Function Aplica(atual As SITUACAOINFLUENCIA, cmb As Gizmox.WebGUI.Forms.ComboBox, define As Func(Of Boolean), reclama As Func(Of Boolean), remove As Func(Of Boolean)) As Boolean
        ' The combo's integer key read back as the enum.
        Dim escolhida As SITUACAOINFLUENCIA = CInt(cmb.SelectedValue)
        ' An unchanged situation sends nothing and counts as success.
        If escolhida = atual Then Return True
        ' INFLUENTE sets the area and RECLAMADA files a complaint. NAO, or any other value,
        ' removes both the area and the complaint.
        Select Case escolhida
            Case SITUACAOINFLUENCIA.INFLUENTE : Return define()
            Case SITUACAOINFLUENCIA.RECLAMADA : Return reclama()
            Case Else : Return remove()
        End Select
    End Function

End Class
