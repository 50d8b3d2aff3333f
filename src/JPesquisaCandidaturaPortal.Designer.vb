<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class JPesquisaCandidaturaPortal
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
        Me.txtPesquisa = New Gizmox.WebGUI.Forms.TextBox()
        Me.btnPesquisar = New Gizmox.WebGUI.Forms.Button()
        Me.dgCandidaturas = New Gizmox.WebGUI.Forms.DataGridView()
        Me.dgtNome = New Gizmox.WebGUI.Forms.DataGridViewTextBoxColumn()
        Me.dgtDocIdent = New Gizmox.WebGUI.Forms.DataGridViewTextBoxColumn()
        Me.dgtIdPortal = New Gizmox.WebGUI.Forms.DataGridViewTextBoxColumn()
        Me.dgtEscola = New Gizmox.WebGUI.Forms.DataGridViewTextBoxColumn()
        Me.btnFundir = New Gizmox.WebGUI.Forms.Button()
        CType(Me.dgCandidaturas, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'txtPesquisa
        '
        Me.txtPesquisa.AllowDrag = False
        Me.txtPesquisa.CustomTemplate = "TemporarioTextBox"
        Me.txtPesquisa.Location = New System.Drawing.Point(9, 9)
        Me.txtPesquisa.Name = "txtPesquisa"
        Me.txtPesquisa.Size = New System.Drawing.Size(420, 20)
        Me.txtPesquisa.TabIndex = 0
        '
        'btnPesquisar
        '
        Me.btnPesquisar.CustomTemplate = "btPesquisar"
        Me.btnPesquisar.Location = New System.Drawing.Point(435, 7)
        Me.btnPesquisar.Name = "btnPesquisar"
        Me.btnPesquisar.Size = New System.Drawing.Size(90, 23)
        Me.btnPesquisar.TabIndex = 1
        Me.btnPesquisar.Text = "Pesquisar"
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
        Me.dgCandidaturas.Columns.AddRange(New Gizmox.WebGUI.Forms.DataGridViewColumn() {Me.dgtNome, Me.dgtDocIdent, Me.dgtIdPortal, Me.dgtEscola})
        Me.dgCandidaturas.CustomTemplate = "TemporarioNovoStyle"
        Me.dgCandidaturas.Location = New System.Drawing.Point(9, 37)
        Me.dgCandidaturas.MultiSelect = False
        Me.dgCandidaturas.Name = "dgCandidaturas"
        Me.dgCandidaturas.ReadOnly = True
        Me.dgCandidaturas.Size = New System.Drawing.Size(620, 200)
        Me.dgCandidaturas.TabIndex = 2
        Me.dgCandidaturas.UseInternalPaging = False
        '
        'dgtNome
        '
        Me.dgtNome.AutoSizeMode = Gizmox.WebGUI.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.dgtNome.HeaderText = "Nome"
        Me.dgtNome.Name = "dgtNome"
        '
        'dgtDocIdent
        '
        Me.dgtDocIdent.HeaderText = "N.º ID"
        Me.dgtDocIdent.Name = "dgtDocIdent"
        Me.dgtDocIdent.Width = 100
        '
        'dgtIdPortal
        '
        Me.dgtIdPortal.HeaderText = "Processo do portal"
        Me.dgtIdPortal.Name = "dgtIdPortal"
        Me.dgtIdPortal.Width = 110
        '
        'dgtEscola
        '
        Me.dgtEscola.HeaderText = "1ª Escola"
        Me.dgtEscola.Name = "dgtEscola"
        Me.dgtEscola.Width = 185
        '
        'btnFundir
        '
        Me.btnFundir.Anchor = Gizmox.WebGUI.Forms.AnchorStyles.Bottom
        Me.btnFundir.CustomTemplate = "BTFlatFundoLaranja"
        Me.btnFundir.Location = New System.Drawing.Point(457, 245)
        Me.btnFundir.Name = "btnFundir"
        Me.btnFundir.Size = New System.Drawing.Size(172, 23)
        Me.btnFundir.TabIndex = 3
        Me.btnFundir.Text = "Fundir candidatura"
        '
        'JPesquisaCandidaturaPortal
        '
        Me.Controls.Add(Me.btnFundir)
        Me.Controls.Add(Me.dgCandidaturas)
        Me.Controls.Add(Me.btnPesquisar)
        Me.Controls.Add(Me.txtPesquisa)
        Me.CustomTemplate = "PopUpMove"
        Me.FormBorderStyle = Gizmox.WebGUI.Forms.FormBorderStyle.Sizable
        Me.Size = New System.Drawing.Size(640, 280)
        Me.Text = "Fundir com a candidatura do Portal das Matrículas"
        CType(Me.dgCandidaturas, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents txtPesquisa As Gizmox.WebGUI.Forms.TextBox
    Friend WithEvents btnPesquisar As Gizmox.WebGUI.Forms.Button
    Friend WithEvents dgCandidaturas As Gizmox.WebGUI.Forms.DataGridView
    Friend WithEvents dgtNome As Gizmox.WebGUI.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dgtDocIdent As Gizmox.WebGUI.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dgtIdPortal As Gizmox.WebGUI.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dgtEscola As Gizmox.WebGUI.Forms.DataGridViewTextBoxColumn
    Friend WithEvents btnFundir As Gizmox.WebGUI.Forms.Button
End Class
