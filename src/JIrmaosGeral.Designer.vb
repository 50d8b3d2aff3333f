<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class JIrmaosGeral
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
        Dim DataGridViewCellStyle1 As Gizmox.WebGUI.Forms.DataGridViewCellStyle = New Gizmox.WebGUI.Forms.DataGridViewCellStyle()
        Me.dgIrmaos = New Gizmox.WebGUI.Forms.DataGridView()
        Me.dgtCandidato = New Gizmox.WebGUI.Forms.DataGridViewTextBoxColumn()
        Me.dgtEscola = New Gizmox.WebGUI.Forms.DataGridViewTextBoxColumn()
        Me.dgtIrmaosIndicados = New Gizmox.WebGUI.Forms.DataGridViewTextBoxColumn()
        Me.dgtAnosIrmaos = New Gizmox.WebGUI.Forms.DataGridViewTextBoxColumn()
        Me.dgtAlunosDaEscola = New Gizmox.WebGUI.Forms.DataGridViewTextBoxColumn()
        CType(Me.dgIrmaos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'dgIrmaos
        '
        Me.dgIrmaos.AllowDrag = False
        Me.dgIrmaos.AllowUserToAddRows = False
        Me.dgIrmaos.AllowUserToDeleteRows = False
        Me.dgIrmaos.Anchor = CType((((Gizmox.WebGUI.Forms.AnchorStyles.Top Or Gizmox.WebGUI.Forms.AnchorStyles.Bottom) _
            Or Gizmox.WebGUI.Forms.AnchorStyles.Left) _
            Or Gizmox.WebGUI.Forms.AnchorStyles.Right), Gizmox.WebGUI.Forms.AnchorStyles)
        Me.dgIrmaos.AutoSizeRowsMode = Gizmox.WebGUI.Forms.DataGridViewAutoSizeRowsMode.AllCells
        Me.dgIrmaos.ColumnHeadersHeightSizeMode = Gizmox.WebGUI.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgIrmaos.Columns.AddRange(New Gizmox.WebGUI.Forms.DataGridViewColumn() {Me.dgtCandidato, Me.dgtEscola, Me.dgtIrmaosIndicados, Me.dgtAnosIrmaos, Me.dgtAlunosDaEscola})
        Me.dgIrmaos.CustomTemplate = "TemporarioNovoStyle"
        Me.dgIrmaos.Location = New System.Drawing.Point(9, 9)
        Me.dgIrmaos.Name = "dgIrmaos"
        DataGridViewCellStyle1.WrapMode = Gizmox.WebGUI.Forms.DataGridViewTriState.[True]
        Me.dgIrmaos.RowsDefaultCellStyle = DataGridViewCellStyle1
        Me.dgIrmaos.ReadOnly = True
        Me.dgIrmaos.RowHeadersVisible = False
        Me.dgIrmaos.Size = New System.Drawing.Size(968, 432)
        Me.dgIrmaos.UseInternalPaging = False
        Me.dgIrmaos.TabIndex = 0
        '
        'dgtCandidato
        '
        Me.dgtCandidato.HeaderText = "Candidato"
        Me.dgtCandidato.Name = "dgtCandidato"
        Me.dgtCandidato.Width = 180
        '
        'dgtEscola
        '
        Me.dgtEscola.HeaderText = "Escola"
        Me.dgtEscola.Name = "dgtEscola"
        Me.dgtEscola.Width = 180
        '
        'dgtIrmaosIndicados
        '
        Me.dgtIrmaosIndicados.HeaderText = "Irmãos indicados"
        Me.dgtIrmaosIndicados.Name = "dgtIrmaosIndicados"
        Me.dgtIrmaosIndicados.Width = 160
        '
        'dgtAnosIrmaos
        '
        Me.dgtAnosIrmaos.HeaderText = "Anos de frequência"
        Me.dgtAnosIrmaos.Name = "dgtAnosIrmaos"
        Me.dgtAnosIrmaos.Width = 90
        '
        'dgtAlunosDaEscola
        '
        Me.dgtAlunosDaEscola.AutoSizeMode = Gizmox.WebGUI.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.dgtAlunosDaEscola.HeaderText = "Alunos da escola com os mesmos apelidos"
        Me.dgtAlunosDaEscola.Name = "dgtAlunosDaEscola"
        '
        'JIrmaosGeral
        '
        Me.Controls.Add(Me.dgIrmaos)
        Me.CustomTemplate = "PopUpMove"
        Me.FormBorderStyle = Gizmox.WebGUI.Forms.FormBorderStyle.Sizable
        Me.Size = New System.Drawing.Size(986, 450)
        Me.Text = "Irmãos na escola"
        CType(Me.dgIrmaos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents dgIrmaos As Gizmox.WebGUI.Forms.DataGridView
    Friend WithEvents dgtCandidato As Gizmox.WebGUI.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dgtEscola As Gizmox.WebGUI.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dgtIrmaosIndicados As Gizmox.WebGUI.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dgtAnosIrmaos As Gizmox.WebGUI.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dgtAlunosDaEscola As Gizmox.WebGUI.Forms.DataGridViewTextBoxColumn
End Class
