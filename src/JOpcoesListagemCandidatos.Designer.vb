<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class JOpcoesListagemCandidatos
    Inherits InovarMais.Core.Web.FormBase

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Web Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Web Form Designer
    'It can be modified using the Web Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ckbPortal = New Gizmox.WebGUI.Forms.CheckBox()
        Me.ckbContinuacao = New Gizmox.WebGUI.Forms.CheckBox()
        Me.ckb1Opcao = New Gizmox.WebGUI.Forms.CheckBox()
        Me.ckbExcluirTardias = New Gizmox.WebGUI.Forms.CheckBox()
        Me.ckbColunaTardia = New Gizmox.WebGUI.Forms.CheckBox()
        Me.btnImprimir = New Gizmox.WebGUI.Forms.Button()
        Me.SuspendLayout()
        '
        'ckbPortal
        '
        Me.ckbPortal.Checked = True
        Me.ckbPortal.CustomTemplate = "TemporarioCheckBox"
        Me.ckbPortal.Location = New System.Drawing.Point(12, 12)
        Me.ckbPortal.Name = "ckbPortal"
        Me.ckbPortal.Size = New System.Drawing.Size(300, 17)
        Me.ckbPortal.TabIndex = 0
        Me.ckbPortal.Text = "Candidaturas importadas do portal"
        '
        'ckbContinuacao
        '
        Me.ckbContinuacao.Checked = True
        Me.ckbContinuacao.CustomTemplate = "TemporarioCheckBox"
        Me.ckbContinuacao.Location = New System.Drawing.Point(12, 37)
        Me.ckbContinuacao.Name = "ckbContinuacao"
        Me.ckbContinuacao.Size = New System.Drawing.Size(300, 17)
        Me.ckbContinuacao.TabIndex = 1
        Me.ckbContinuacao.Text = "Candidaturas de continuação"
        '
        'ckb1Opcao
        '
        Me.ckb1Opcao.CustomTemplate = "TemporarioCheckBox"
        Me.ckb1Opcao.Location = New System.Drawing.Point(12, 62)
        Me.ckb1Opcao.Name = "ckb1Opcao"
        Me.ckb1Opcao.Size = New System.Drawing.Size(300, 17)
        Me.ckb1Opcao.TabIndex = 2
        Me.ckb1Opcao.Text = "Apenas a 1.ª opção"
        '
        'ckbExcluirTardias
        '
        Me.ckbExcluirTardias.CustomTemplate = "TemporarioCheckBox"
        Me.ckbExcluirTardias.Location = New System.Drawing.Point(12, 87)
        Me.ckbExcluirTardias.Name = "ckbExcluirTardias"
        Me.ckbExcluirTardias.Size = New System.Drawing.Size(300, 17)
        Me.ckbExcluirTardias.TabIndex = 3
        Me.ckbExcluirTardias.Text = "Excluir candidaturas tardias"
        '
        'ckbColunaTardia
        '
        Me.ckbColunaTardia.CustomTemplate = "TemporarioCheckBox"
        Me.ckbColunaTardia.Location = New System.Drawing.Point(12, 112)
        Me.ckbColunaTardia.Name = "ckbColunaTardia"
        Me.ckbColunaTardia.Size = New System.Drawing.Size(300, 17)
        Me.ckbColunaTardia.TabIndex = 4
        Me.ckbColunaTardia.Text = "Incluir coluna de candidatura tardia"
        '
        'btnImprimir
        '
        Me.btnImprimir.Anchor = Gizmox.WebGUI.Forms.AnchorStyles.Bottom
        Me.btnImprimir.CustomTemplate = "BTFlatFundoVermelho"
        Me.btnImprimir.Location = New System.Drawing.Point(100, 142)
        Me.btnImprimir.Name = "btnImprimir"
        Me.btnImprimir.Size = New System.Drawing.Size(130, 23)
        Me.btnImprimir.TabIndex = 5
        Me.btnImprimir.Text = "Imprimir"
        '
        'JOpcoesListagemCandidatos
        '
        Me.Controls.Add(Me.btnImprimir)
        Me.Controls.Add(Me.ckbColunaTardia)
        Me.Controls.Add(Me.ckbExcluirTardias)
        Me.Controls.Add(Me.ckb1Opcao)
        Me.Controls.Add(Me.ckbContinuacao)
        Me.Controls.Add(Me.ckbPortal)
        Me.CustomTemplate = "PopUpMove"
        Me.FormBorderStyle = Gizmox.WebGUI.Forms.FormBorderStyle.Sizable
        Me.Size = New System.Drawing.Size(330, 210)
        Me.Text = "Lista de candidatos"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ckbPortal As Gizmox.WebGUI.Forms.CheckBox
    Friend WithEvents ckbContinuacao As Gizmox.WebGUI.Forms.CheckBox
    Friend WithEvents ckb1Opcao As Gizmox.WebGUI.Forms.CheckBox
    Friend WithEvents ckbExcluirTardias As Gizmox.WebGUI.Forms.CheckBox
    Friend WithEvents ckbColunaTardia As Gizmox.WebGUI.Forms.CheckBox
    Friend WithEvents btnImprimir As Gizmox.WebGUI.Forms.Button
End Class
