<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class JReclamacao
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
        Me.dgReclamacoes = New Gizmox.WebGUI.Forms.DataGridView()
        Me.colAluno = New Gizmox.WebGUI.Forms.DataGridViewTextBoxColumn()
        Me.colNumeroIdentificacao = New Gizmox.WebGUI.Forms.DataGridViewTextBoxColumn()
        Me.colEscola = New Gizmox.WebGUI.Forms.DataGridViewTextBoxColumn()
        Me.colArea = New Gizmox.WebGUI.Forms.DataGridViewTextBoxColumn()
        Me.colReclamante = New Gizmox.WebGUI.Forms.DataGridViewTextBoxColumn()
        CType(Me.dgReclamacoes, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'dgReclamacoes
        '
        Me.dgReclamacoes.AllowDrag = False
        Me.dgReclamacoes.Anchor = CType((((Gizmox.WebGUI.Forms.AnchorStyles.Top Or Gizmox.WebGUI.Forms.AnchorStyles.Bottom) _
            Or Gizmox.WebGUI.Forms.AnchorStyles.Left) _
            Or Gizmox.WebGUI.Forms.AnchorStyles.Right), Gizmox.WebGUI.Forms.AnchorStyles)
        Me.dgReclamacoes.ColumnHeadersHeightSizeMode = Gizmox.WebGUI.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgReclamacoes.Columns.AddRange(New Gizmox.WebGUI.Forms.DataGridViewColumn() {Me.colAluno, Me.colNumeroIdentificacao, Me.colEscola, Me.colArea, Me.colReclamante})
        Me.dgReclamacoes.CustomTemplate = "TemporarioNovoStyle"
        Me.dgReclamacoes.Location = New System.Drawing.Point(9, 9)
        Me.dgReclamacoes.Name = "dgReclamacoes"
        Me.dgReclamacoes.ReadOnly = True
        Me.dgReclamacoes.Size = New System.Drawing.Size(768, 332)
        Me.dgReclamacoes.UseInternalPaging = False
        Me.dgReclamacoes.TabIndex = 0
        '
        'colAluno
        '
        Me.colAluno.AutoSizeMode = Gizmox.WebGUI.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colAluno.HeaderText = "Aluno"
        Me.colAluno.Name = "colAluno"
        '
        'colNumeroIdentificacao
        '
        Me.colNumeroIdentificacao.AutoSizeMode = Gizmox.WebGUI.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colNumeroIdentificacao.HeaderText = "N.º identificação"
        Me.colNumeroIdentificacao.Name = "colNumeroIdentificacao"
        '
        'colEscola
        '
        Me.colEscola.AutoSizeMode = Gizmox.WebGUI.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colEscola.HeaderText = "Escola"
        Me.colEscola.Name = "colEscola"
        '
        'colArea
        '
        Me.colArea.AutoSizeMode = Gizmox.WebGUI.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colArea.HeaderText = "Área de influência"
        Me.colArea.Name = "colArea"
        '
        'colReclamante
        '
        Me.colReclamante.AutoSizeMode = Gizmox.WebGUI.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colReclamante.HeaderText = "Reclamante (EE)"
        Me.colReclamante.Name = "colReclamante"
        '
        'JReclamacao
        '
        Me.BackColor = System.Drawing.Color.LightSteelBlue
        Me.Controls.Add(Me.dgReclamacoes)
        Me.CustomTemplate = "PopUpMove"
        Me.FormBorderStyle = Gizmox.WebGUI.Forms.FormBorderStyle.Sizable
        Me.Size = New System.Drawing.Size(786, 350)
        Me.Text = "Reclamações"
        CType(Me.dgReclamacoes, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents dgReclamacoes As Gizmox.WebGUI.Forms.DataGridView
    Friend WithEvents colAluno As Gizmox.WebGUI.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colNumeroIdentificacao As Gizmox.WebGUI.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colEscola As Gizmox.WebGUI.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colArea As Gizmox.WebGUI.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colReclamante As Gizmox.WebGUI.Forms.DataGridViewTextBoxColumn
End Class
