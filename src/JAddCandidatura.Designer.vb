<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class JAddCandidatura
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
        Me.lblNomeAluno = New Gizmox.WebGUI.Forms.Label()
        Me.txtNomeAluno = New Gizmox.WebGUI.Forms.TextBox()
        Me.lblDocumento = New Gizmox.WebGUI.Forms.Label()
        Me.txtDocumento = New Gizmox.WebGUI.Forms.TextBox()
        Me.lblDtnNascimento = New Gizmox.WebGUI.Forms.Label()
        Me.txtDtnNascimento = New Gizmox.WebGUI.Forms.MaskedTextBox()
        Me.lblMoradaAluno = New Gizmox.WebGUI.Forms.Label()
        Me.txtMoradaAluno = New Gizmox.WebGUI.Forms.TextBox()
        Me.txtCodPostalAluno = New Gizmox.WebGUI.Forms.MaskedTextBox()
        Me.txtLocalidadeAluno = New Gizmox.WebGUI.Forms.TextBox()
        Me.lblNomeEE = New Gizmox.WebGUI.Forms.Label()
        Me.txtNomeEE = New Gizmox.WebGUI.Forms.TextBox()
        Me.lblMoradaEE = New Gizmox.WebGUI.Forms.Label()
        Me.txtMoradaResidenciaEE = New Gizmox.WebGUI.Forms.TextBox()
        Me.txtCodPostalResidenciaEE = New Gizmox.WebGUI.Forms.MaskedTextBox()
        Me.txtLocalidadeResidenciaEE = New Gizmox.WebGUI.Forms.TextBox()
        Me.lblPreferencias = New Gizmox.WebGUI.Forms.Label()
        Me.cmbEscola = New Gizmox.WebGUI.Forms.ComboBox()
        Me.cmbCurso = New Gizmox.WebGUI.Forms.ComboBox()
        Me.btnAdicionarPreferencia = New Gizmox.WebGUI.Forms.Button()
        Me.lstPreferencias = New Gizmox.WebGUI.Forms.ListBox()
        Me.btnEnviar = New Gizmox.WebGUI.Forms.Button()
        Me.SuspendLayout()
        '
        'lblNomeAluno
        '
        Me.lblNomeAluno.AutoSize = True
        Me.lblNomeAluno.CustomTemplate = "TemporarioLegendas"
        Me.lblNomeAluno.Location = New System.Drawing.Point(9, 12)
        Me.lblNomeAluno.Text = "Nome do aluno"
        Me.lblNomeAluno.Name = "lblNomeAluno"
        Me.lblNomeAluno.TabIndex = 0
        '
        'txtNomeAluno
        '
        Me.txtNomeAluno.AllowDrag = False
        Me.txtNomeAluno.CustomTemplate = "TemporarioTextBox"
        Me.txtNomeAluno.Location = New System.Drawing.Point(150, 9)
        Me.txtNomeAluno.Size = New System.Drawing.Size(390, 20)
        Me.txtNomeAluno.Name = "txtNomeAluno"
        Me.txtNomeAluno.TabIndex = 1
        '
        'lblDocumento
        '
        Me.lblDocumento.AutoSize = True
        Me.lblDocumento.CustomTemplate = "TemporarioLegendas"
        Me.lblDocumento.Location = New System.Drawing.Point(9, 38)
        Me.lblDocumento.Text = "Documento de identificação"
        Me.lblDocumento.Name = "lblDocumento"
        Me.lblDocumento.TabIndex = 2
        '
        'txtDocumento
        '
        Me.txtDocumento.AllowDrag = False
        Me.txtDocumento.CustomTemplate = "TemporarioTextBox"
        Me.txtDocumento.Location = New System.Drawing.Point(150, 35)
        Me.txtDocumento.Size = New System.Drawing.Size(150, 20)
        Me.txtDocumento.Name = "txtDocumento"
        Me.txtDocumento.TabIndex = 3
        '
        'lblDtnNascimento
        '
        Me.lblDtnNascimento.AutoSize = True
        Me.lblDtnNascimento.CustomTemplate = "TemporarioLegendas"
        Me.lblDtnNascimento.Location = New System.Drawing.Point(9, 64)
        Me.lblDtnNascimento.Text = "Data de nascimento"
        Me.lblDtnNascimento.Name = "lblDtnNascimento"
        Me.lblDtnNascimento.TabIndex = 4
        '
        'txtDtnNascimento
        '
        Me.txtDtnNascimento.AllowDrag = False
        Me.txtDtnNascimento.CustomStyle = "Masked"
        Me.txtDtnNascimento.CustomTemplate = "TemporarioTextBox"
        Me.txtDtnNascimento.Location = New System.Drawing.Point(150, 61)
        Me.txtDtnNascimento.Size = New System.Drawing.Size(80, 20)
        Me.txtDtnNascimento.Mask = "##-##-####"
        Me.txtDtnNascimento.Name = "txtDtnNascimento"
        Me.txtDtnNascimento.TabIndex = 5
        '
        'lblMoradaAluno
        '
        Me.lblMoradaAluno.AutoSize = True
        Me.lblMoradaAluno.CustomTemplate = "TemporarioLegendas"
        Me.lblMoradaAluno.Location = New System.Drawing.Point(9, 90)
        Me.lblMoradaAluno.Text = "Morada do aluno"
        Me.lblMoradaAluno.Name = "lblMoradaAluno"
        Me.lblMoradaAluno.TabIndex = 6
        '
        'txtMoradaAluno
        '
        Me.txtMoradaAluno.AllowDrag = False
        Me.txtMoradaAluno.CustomTemplate = "TemporarioTextBox"
        Me.txtMoradaAluno.Location = New System.Drawing.Point(150, 87)
        Me.txtMoradaAluno.Size = New System.Drawing.Size(390, 20)
        Me.txtMoradaAluno.Name = "txtMoradaAluno"
        Me.txtMoradaAluno.TabIndex = 7
        '
        'txtCodPostalAluno
        '
        Me.txtCodPostalAluno.AllowDrag = False
        Me.txtCodPostalAluno.CustomStyle = "Masked"
        Me.txtCodPostalAluno.CustomTemplate = "TemporarioTextBox"
        Me.txtCodPostalAluno.Location = New System.Drawing.Point(150, 113)
        Me.txtCodPostalAluno.Size = New System.Drawing.Size(70, 20)
        Me.txtCodPostalAluno.Mask = "0000-000"
        Me.txtCodPostalAluno.Name = "txtCodPostalAluno"
        Me.txtCodPostalAluno.TabIndex = 8
        '
        'txtLocalidadeAluno
        '
        Me.txtLocalidadeAluno.AllowDrag = False
        Me.txtLocalidadeAluno.CustomTemplate = "TemporarioTextBox"
        Me.txtLocalidadeAluno.Location = New System.Drawing.Point(226, 113)
        Me.txtLocalidadeAluno.Size = New System.Drawing.Size(314, 20)
        Me.txtLocalidadeAluno.Name = "txtLocalidadeAluno"
        Me.txtLocalidadeAluno.TabIndex = 9
        '
        'lblNomeEE
        '
        Me.lblNomeEE.AutoSize = True
        Me.lblNomeEE.CustomTemplate = "TemporarioLegendas"
        Me.lblNomeEE.Location = New System.Drawing.Point(9, 142)
        Me.lblNomeEE.Text = "Encarregado de educação"
        Me.lblNomeEE.Name = "lblNomeEE"
        Me.lblNomeEE.TabIndex = 10
        '
        'txtNomeEE
        '
        Me.txtNomeEE.AllowDrag = False
        Me.txtNomeEE.CustomTemplate = "TemporarioTextBox"
        Me.txtNomeEE.Location = New System.Drawing.Point(150, 139)
        Me.txtNomeEE.Size = New System.Drawing.Size(390, 20)
        Me.txtNomeEE.Name = "txtNomeEE"
        Me.txtNomeEE.TabIndex = 11
        '
        'lblMoradaEE
        '
        Me.lblMoradaEE.AutoSize = True
        Me.lblMoradaEE.CustomTemplate = "TemporarioLegendas"
        Me.lblMoradaEE.Location = New System.Drawing.Point(9, 168)
        Me.lblMoradaEE.Text = "Morada do EE"
        Me.lblMoradaEE.Name = "lblMoradaEE"
        Me.lblMoradaEE.TabIndex = 12
        '
        'txtMoradaResidenciaEE
        '
        Me.txtMoradaResidenciaEE.AllowDrag = False
        Me.txtMoradaResidenciaEE.CustomTemplate = "TemporarioTextBox"
        Me.txtMoradaResidenciaEE.Location = New System.Drawing.Point(150, 165)
        Me.txtMoradaResidenciaEE.Size = New System.Drawing.Size(390, 20)
        Me.txtMoradaResidenciaEE.Name = "txtMoradaResidenciaEE"
        Me.txtMoradaResidenciaEE.TabIndex = 13
        '
        'txtCodPostalResidenciaEE
        '
        Me.txtCodPostalResidenciaEE.AllowDrag = False
        Me.txtCodPostalResidenciaEE.CustomStyle = "Masked"
        Me.txtCodPostalResidenciaEE.CustomTemplate = "TemporarioTextBox"
        Me.txtCodPostalResidenciaEE.Location = New System.Drawing.Point(150, 191)
        Me.txtCodPostalResidenciaEE.Size = New System.Drawing.Size(70, 20)
        Me.txtCodPostalResidenciaEE.Mask = "0000-000"
        Me.txtCodPostalResidenciaEE.Name = "txtCodPostalResidenciaEE"
        Me.txtCodPostalResidenciaEE.TabIndex = 14
        '
        'txtLocalidadeResidenciaEE
        '
        Me.txtLocalidadeResidenciaEE.AllowDrag = False
        Me.txtLocalidadeResidenciaEE.CustomTemplate = "TemporarioTextBox"
        Me.txtLocalidadeResidenciaEE.Location = New System.Drawing.Point(226, 191)
        Me.txtLocalidadeResidenciaEE.Size = New System.Drawing.Size(314, 20)
        Me.txtLocalidadeResidenciaEE.Name = "txtLocalidadeResidenciaEE"
        Me.txtLocalidadeResidenciaEE.TabIndex = 15
        '
        'lblPreferencias
        '
        Me.lblPreferencias.AutoSize = True
        Me.lblPreferencias.CustomTemplate = "TemporarioLegendas"
        Me.lblPreferencias.Location = New System.Drawing.Point(9, 224)
        Me.lblPreferencias.Text = "Preferências"
        Me.lblPreferencias.Name = "lblPreferencias"
        Me.lblPreferencias.TabIndex = 16
        '
        'cmbEscola
        '
        Me.cmbEscola.AllowDrag = False
        Me.cmbEscola.CustomTemplate = "TemporarioComboBox"
        Me.cmbEscola.DropDownStyle = Gizmox.WebGUI.Forms.ComboBoxStyle.DropDownList
        Me.cmbEscola.Location = New System.Drawing.Point(150, 221)
        Me.cmbEscola.Size = New System.Drawing.Size(390, 21)
        Me.cmbEscola.Name = "cmbEscola"
        Me.cmbEscola.TabIndex = 17
        '
        'cmbCurso
        '
        Me.cmbCurso.AllowDrag = False
        Me.cmbCurso.CustomTemplate = "TemporarioComboBox"
        Me.cmbCurso.DropDownStyle = Gizmox.WebGUI.Forms.ComboBoxStyle.DropDownList
        Me.cmbCurso.Location = New System.Drawing.Point(150, 248)
        Me.cmbCurso.Size = New System.Drawing.Size(284, 21)
        Me.cmbCurso.Name = "cmbCurso"
        Me.cmbCurso.TabIndex = 18
        '
        'btnAdicionarPreferencia
        '
        Me.btnAdicionarPreferencia.CustomTemplate = "TemporarioButton"
        Me.btnAdicionarPreferencia.Location = New System.Drawing.Point(440, 247)
        Me.btnAdicionarPreferencia.Size = New System.Drawing.Size(100, 23)
        Me.btnAdicionarPreferencia.Text = "Adicionar"
        Me.btnAdicionarPreferencia.Name = "btnAdicionarPreferencia"
        Me.btnAdicionarPreferencia.TabIndex = 19
        '
        'lstPreferencias
        '
        Me.lstPreferencias.Location = New System.Drawing.Point(150, 276)
        Me.lstPreferencias.Size = New System.Drawing.Size(390, 110)
        Me.lstPreferencias.Name = "lstPreferencias"
        Me.lstPreferencias.TabIndex = 20
        '
        'btnEnviar
        '
        Me.btnEnviar.CustomTemplate = "TemporarioButton"
        Me.btnEnviar.Location = New System.Drawing.Point(440, 400)
        Me.btnEnviar.Size = New System.Drawing.Size(100, 23)
        Me.btnEnviar.Text = "Enviar à central"
        Me.btnEnviar.Name = "btnEnviar"
        Me.btnEnviar.TabIndex = 21
        '
        'JAddCandidatura
        '
        Me.BackColor = System.Drawing.Color.LightSteelBlue
        Me.Controls.Add(Me.lblNomeAluno)
        Me.Controls.Add(Me.txtNomeAluno)
        Me.Controls.Add(Me.lblDocumento)
        Me.Controls.Add(Me.txtDocumento)
        Me.Controls.Add(Me.lblDtnNascimento)
        Me.Controls.Add(Me.txtDtnNascimento)
        Me.Controls.Add(Me.lblMoradaAluno)
        Me.Controls.Add(Me.txtMoradaAluno)
        Me.Controls.Add(Me.txtCodPostalAluno)
        Me.Controls.Add(Me.txtLocalidadeAluno)
        Me.Controls.Add(Me.lblNomeEE)
        Me.Controls.Add(Me.txtNomeEE)
        Me.Controls.Add(Me.lblMoradaEE)
        Me.Controls.Add(Me.txtMoradaResidenciaEE)
        Me.Controls.Add(Me.txtCodPostalResidenciaEE)
        Me.Controls.Add(Me.txtLocalidadeResidenciaEE)
        Me.Controls.Add(Me.lblPreferencias)
        Me.Controls.Add(Me.cmbEscola)
        Me.Controls.Add(Me.cmbCurso)
        Me.Controls.Add(Me.btnAdicionarPreferencia)
        Me.Controls.Add(Me.lstPreferencias)
        Me.Controls.Add(Me.btnEnviar)
        Me.CustomTemplate = "PopUpMove"
        Me.Size = New System.Drawing.Size(560, 470)
        Me.Text = "Nova candidatura"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblNomeAluno As Gizmox.WebGUI.Forms.Label
    Friend WithEvents txtNomeAluno As Gizmox.WebGUI.Forms.TextBox
    Friend WithEvents lblDocumento As Gizmox.WebGUI.Forms.Label
    Friend WithEvents txtDocumento As Gizmox.WebGUI.Forms.TextBox
    Friend WithEvents lblDtnNascimento As Gizmox.WebGUI.Forms.Label
    Friend WithEvents txtDtnNascimento As Gizmox.WebGUI.Forms.MaskedTextBox
    Friend WithEvents lblMoradaAluno As Gizmox.WebGUI.Forms.Label
    Friend WithEvents txtMoradaAluno As Gizmox.WebGUI.Forms.TextBox
    Friend WithEvents txtCodPostalAluno As Gizmox.WebGUI.Forms.MaskedTextBox
    Friend WithEvents txtLocalidadeAluno As Gizmox.WebGUI.Forms.TextBox
    Friend WithEvents lblNomeEE As Gizmox.WebGUI.Forms.Label
    Friend WithEvents txtNomeEE As Gizmox.WebGUI.Forms.TextBox
    Friend WithEvents lblMoradaEE As Gizmox.WebGUI.Forms.Label
    Friend WithEvents txtMoradaResidenciaEE As Gizmox.WebGUI.Forms.TextBox
    Friend WithEvents txtCodPostalResidenciaEE As Gizmox.WebGUI.Forms.MaskedTextBox
    Friend WithEvents txtLocalidadeResidenciaEE As Gizmox.WebGUI.Forms.TextBox
    Friend WithEvents lblPreferencias As Gizmox.WebGUI.Forms.Label
    Friend WithEvents cmbEscola As Gizmox.WebGUI.Forms.ComboBox
    Friend WithEvents cmbCurso As Gizmox.WebGUI.Forms.ComboBox
    Friend WithEvents btnAdicionarPreferencia As Gizmox.WebGUI.Forms.Button
    Friend WithEvents lstPreferencias As Gizmox.WebGUI.Forms.ListBox
    Friend WithEvents btnEnviar As Gizmox.WebGUI.Forms.Button
End Class
