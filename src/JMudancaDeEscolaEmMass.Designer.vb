<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class JMudancaDeEscolaEmMass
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
        Me.dgCandidaturas = New Gizmox.WebGUI.Forms.DataGridView()
        Me.dgcEscolher = New Gizmox.WebGUI.Forms.DataGridViewCheckBoxColumn()
        Me.dgtNome = New Gizmox.WebGUI.Forms.DataGridViewTextBoxColumn()
        Me.dgtDocIdent = New Gizmox.WebGUI.Forms.DataGridViewTextBoxColumn()
        Me.dgtEscola = New Gizmox.WebGUI.Forms.DataGridViewTextBoxColumn()
        Me.Label1 = New Gizmox.WebGUI.Forms.Label()
        Me.cmbEscola = New Gizmox.WebGUI.Forms.ComboBox()
        Me.btnMudar = New Gizmox.WebGUI.Forms.Button()
        CType(Me.dgCandidaturas, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'dgCandidaturas
        '
        Me.dgCandidaturas.AllowDrag = False
        Me.dgCandidaturas.AllowUserToAddRows = False
        Me.dgCandidaturas.AllowUserToDeleteRows = False
        Me.dgCandidaturas.Anchor = CType((((Gizmox.WebGUI.Forms.AnchorStyles.Top Or Gizmox.WebGUI.Forms.AnchorStyles.Bottom) _
            Or Gizmox.WebGUI.Forms.AnchorStyles.Left) _
            Or Gizmox.WebGUI.Forms.AnchorStyles.Right), Gizmox.WebGUI.Forms.AnchorStyles)
        Me.dgCandidaturas.ColumnHeadersHeightSizeMode = Gizmox.WebGUI.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgCandidaturas.Columns.AddRange(New Gizmox.WebGUI.Forms.DataGridViewColumn() {Me.dgcEscolher, Me.dgtNome, Me.dgtDocIdent, Me.dgtEscola})
        Me.dgCandidaturas.CustomTemplate = "TemporarioNovoStyle"
        Me.dgCandidaturas.Location = New System.Drawing.Point(9, 9)
        Me.dgCandidaturas.Name = "dgCandidaturas"
        Me.dgCandidaturas.Size = New System.Drawing.Size(620, 300)
        Me.dgCandidaturas.TabIndex = 0
        Me.dgCandidaturas.UseInternalPaging = False
        '
        'dgcEscolher
        '
        Me.dgcEscolher.HeaderText = " "
        Me.dgcEscolher.Name = "dgcEscolher"
        Me.dgcEscolher.Width = 30
        '
        'dgtNome
        '
        Me.dgtNome.AutoSizeMode = Gizmox.WebGUI.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.dgtNome.HeaderText = "Nome"
        Me.dgtNome.Name = "dgtNome"
        Me.dgtNome.ReadOnly = True
        '
        'dgtDocIdent
        '
        Me.dgtDocIdent.HeaderText = "N.º ID"
        Me.dgtDocIdent.Name = "dgtDocIdent"
        Me.dgtDocIdent.ReadOnly = True
        Me.dgtDocIdent.Width = 100
        '
        'dgtEscola
        '
        Me.dgtEscola.HeaderText = "Escola do agrupamento"
        Me.dgtEscola.Name = "dgtEscola"
        Me.dgtEscola.ReadOnly = True
        Me.dgtEscola.Width = 185
        '
        'Label1
        '
        Me.Label1.Anchor = CType((Gizmox.WebGUI.Forms.AnchorStyles.Bottom Or Gizmox.WebGUI.Forms.AnchorStyles.Left), Gizmox.WebGUI.Forms.AnchorStyles)
        Me.Label1.AutoSize = True
        Me.Label1.CustomTemplate = "TemporarioLegendas"
        Me.Label1.Location = New System.Drawing.Point(9, 321)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(80, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Mudar para a escola"
        '
        'cmbEscola
        '
        Me.cmbEscola.AllowDrag = False
        Me.cmbEscola.Anchor = CType((Gizmox.WebGUI.Forms.AnchorStyles.Bottom Or Gizmox.WebGUI.Forms.AnchorStyles.Left), Gizmox.WebGUI.Forms.AnchorStyles)
        Me.cmbEscola.CustomTemplate = "TemporarioComboBox"
        Me.cmbEscola.DropDownStyle = Gizmox.WebGUI.Forms.ComboBoxStyle.DropDownList
        Me.cmbEscola.Location = New System.Drawing.Point(130, 317)
        Me.cmbEscola.Name = "cmbEscola"
        Me.cmbEscola.Size = New System.Drawing.Size(300, 21)
        Me.cmbEscola.TabIndex = 2
        '
        'btnMudar
        '
        Me.btnMudar.Anchor = CType((Gizmox.WebGUI.Forms.AnchorStyles.Bottom Or Gizmox.WebGUI.Forms.AnchorStyles.Right), Gizmox.WebGUI.Forms.AnchorStyles)
        Me.btnMudar.CustomTemplate = "BTFlatFundoVermelho"
        Me.btnMudar.Location = New System.Drawing.Point(462, 316)
        Me.btnMudar.Name = "btnMudar"
        Me.btnMudar.Size = New System.Drawing.Size(167, 23)
        Me.btnMudar.TabIndex = 3
        Me.btnMudar.Text = "Mudar escola"
        '
        'JMudancaDeEscolaEmMass
        '
        Me.Controls.Add(Me.btnMudar)
        Me.Controls.Add(Me.cmbEscola)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.dgCandidaturas)
        Me.CustomTemplate = "PopUpMove"
        Me.FormBorderStyle = Gizmox.WebGUI.Forms.FormBorderStyle.Sizable
        Me.Size = New System.Drawing.Size(640, 350)
        Me.Text = "Mudança de escola em massa"
        CType(Me.dgCandidaturas, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents dgCandidaturas As Gizmox.WebGUI.Forms.DataGridView
    Friend WithEvents dgcEscolher As Gizmox.WebGUI.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents dgtNome As Gizmox.WebGUI.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dgtDocIdent As Gizmox.WebGUI.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dgtEscola As Gizmox.WebGUI.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Label1 As Gizmox.WebGUI.Forms.Label
    Friend WithEvents cmbEscola As Gizmox.WebGUI.Forms.ComboBox
    Friend WithEvents btnMudar As Gizmox.WebGUI.Forms.Button
End Class
