<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class JMunicipiosInserirEscolaCandidatura
    Inherits InovarMais.Core.Web.FormBase

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label1 = New Gizmox.WebGUI.Forms.Label()
        Me.txtOrdem = New Gizmox.WebGUI.Forms.TextBox()
        Me.Label2 = New Gizmox.WebGUI.Forms.Label()
        Me.cmbEscola = New Gizmox.WebGUI.Forms.ComboBox()
        Me.Label3 = New Gizmox.WebGUI.Forms.Label()
        Me.cmbCurso = New Gizmox.WebGUI.Forms.ComboBox()
        Me.Label4 = New Gizmox.WebGUI.Forms.Label()
        Me.txtOpcoes = New Gizmox.WebGUI.Forms.TextBox()
        Me.ckbIrmaos = New Gizmox.WebGUI.Forms.CheckBox()
        Me.txtIrmaos = New Gizmox.WebGUI.Forms.TextBox()
        Me.ckbIPSS = New Gizmox.WebGUI.Forms.CheckBox()
        Me.ckbREE = New Gizmox.WebGUI.Forms.CheckBox()
        Me.ckbEEE = New Gizmox.WebGUI.Forms.CheckBox()
        Me.ckbRA = New Gizmox.WebGUI.Forms.CheckBox()
        Me.lblOutrasOpcoes = New Gizmox.WebGUI.Forms.Label()
        Me.btnGuardar = New Gizmox.WebGUI.Forms.Button()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.CustomTemplate = "TemporarioLegendas"
        Me.Label1.Location = New System.Drawing.Point(12, 15)
        Me.Label1.Size = New System.Drawing.Size(110, 13)
        Me.Label1.Text = "Opção"
        Me.Label1.Name = "Label1"
        Me.Label1.TabIndex = 0
        '
        'txtOrdem
        '
        Me.txtOrdem.AllowDrag = False
        Me.txtOrdem.CustomTemplate = "TemporarioTextBox"
        Me.txtOrdem.Location = New System.Drawing.Point(130, 12)
        Me.txtOrdem.Size = New System.Drawing.Size(50, 20)
        Me.txtOrdem.Name = "txtOrdem"
        Me.txtOrdem.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.CustomTemplate = "TemporarioLegendas"
        Me.Label2.Location = New System.Drawing.Point(12, 45)
        Me.Label2.Size = New System.Drawing.Size(110, 13)
        Me.Label2.Text = "Escola"
        Me.Label2.Name = "Label2"
        Me.Label2.TabIndex = 2
        '
        'cmbEscola
        '
        Me.cmbEscola.AllowDrag = False
        Me.cmbEscola.CustomTemplate = "TemporarioComboBox"
        Me.cmbEscola.DropDownStyle = Gizmox.WebGUI.Forms.ComboBoxStyle.DropDownList
        Me.cmbEscola.Location = New System.Drawing.Point(130, 42)
        Me.cmbEscola.Size = New System.Drawing.Size(315, 21)
        Me.cmbEscola.Name = "cmbEscola"
        Me.cmbEscola.TabIndex = 3
        '
        'Label3
        '
        Me.Label3.CustomTemplate = "TemporarioLegendas"
        Me.Label3.Location = New System.Drawing.Point(12, 75)
        Me.Label3.Size = New System.Drawing.Size(110, 13)
        Me.Label3.Text = "Curso"
        Me.Label3.Name = "Label3"
        Me.Label3.TabIndex = 4
        '
        'cmbCurso
        '
        Me.cmbCurso.AllowDrag = False
        Me.cmbCurso.CustomTemplate = "TemporarioComboBox"
        Me.cmbCurso.DropDownStyle = Gizmox.WebGUI.Forms.ComboBoxStyle.DropDownList
        Me.cmbCurso.Location = New System.Drawing.Point(130, 72)
        Me.cmbCurso.Size = New System.Drawing.Size(315, 21)
        Me.cmbCurso.Name = "cmbCurso"
        Me.cmbCurso.TabIndex = 5
        '
        'Label4
        '
        Me.Label4.CustomTemplate = "TemporarioLegendas"
        Me.Label4.Location = New System.Drawing.Point(12, 105)
        Me.Label4.Size = New System.Drawing.Size(110, 13)
        Me.Label4.Text = "Opções"
        Me.Label4.Name = "Label4"
        Me.Label4.TabIndex = 6
        '
        'txtOpcoes
        '
        Me.txtOpcoes.AllowDrag = False
        Me.txtOpcoes.CustomTemplate = "TemporarioTextBox"
        Me.txtOpcoes.Location = New System.Drawing.Point(130, 102)
        Me.txtOpcoes.Size = New System.Drawing.Size(315, 20)
        Me.txtOpcoes.Name = "txtOpcoes"
        Me.txtOpcoes.TabIndex = 7
        '
        'ckbIrmaos
        '
        Me.ckbIrmaos.CustomTemplate = "TemporarioCheckBox"
        Me.ckbIrmaos.Location = New System.Drawing.Point(12, 135)
        Me.ckbIrmaos.Size = New System.Drawing.Size(115, 17)
        Me.ckbIrmaos.Text = "Irmãos na escola"
        Me.ckbIrmaos.Name = "ckbIrmaos"
        Me.ckbIrmaos.TabIndex = 8
        '
        'txtIrmaos
        '
        Me.txtIrmaos.AllowDrag = False
        Me.txtIrmaos.CustomTemplate = "TemporarioTextBox"
        Me.txtIrmaos.Location = New System.Drawing.Point(130, 132)
        Me.txtIrmaos.Size = New System.Drawing.Size(315, 20)
        Me.txtIrmaos.Name = "txtIrmaos"
        Me.txtIrmaos.TabIndex = 9
        '
        'ckbIPSS
        '
        Me.ckbIPSS.CustomTemplate = "TemporarioCheckBox"
        Me.ckbIPSS.Location = New System.Drawing.Point(12, 162)
        Me.ckbIPSS.Size = New System.Drawing.Size(200, 17)
        Me.ckbIPSS.Text = "Frequentou IPSS da área"
        Me.ckbIPSS.Name = "ckbIPSS"
        Me.ckbIPSS.TabIndex = 10
        '
        'ckbREE
        '
        Me.ckbREE.CustomTemplate = "TemporarioCheckBox"
        Me.ckbREE.Enabled = False
        Me.ckbREE.Location = New System.Drawing.Point(12, 189)
        Me.ckbREE.Size = New System.Drawing.Size(300, 17)
        Me.ckbREE.Text = "Área de influência da residência do EE"
        Me.ckbREE.Name = "ckbREE"
        Me.ckbREE.TabIndex = 11
        '
        'ckbEEE
        '
        Me.ckbEEE.CustomTemplate = "TemporarioCheckBox"
        Me.ckbEEE.Enabled = False
        Me.ckbEEE.Location = New System.Drawing.Point(12, 212)
        Me.ckbEEE.Size = New System.Drawing.Size(300, 17)
        Me.ckbEEE.Text = "Área de influência do trabalho do EE"
        Me.ckbEEE.Name = "ckbEEE"
        Me.ckbEEE.TabIndex = 12
        '
        'ckbRA
        '
        Me.ckbRA.CustomTemplate = "TemporarioCheckBox"
        Me.ckbRA.Enabled = False
        Me.ckbRA.Location = New System.Drawing.Point(12, 235)
        Me.ckbRA.Size = New System.Drawing.Size(300, 17)
        Me.ckbRA.Text = "Área de influência da residência do aluno"
        Me.ckbRA.Name = "ckbRA"
        Me.ckbRA.TabIndex = 13
        '
        'lblOutrasOpcoes
        '
        Me.lblOutrasOpcoes.CustomTemplate = "TemporarioLegendas"
        Me.lblOutrasOpcoes.Location = New System.Drawing.Point(12, 262)
        Me.lblOutrasOpcoes.Size = New System.Drawing.Size(260, 13)
        Me.lblOutrasOpcoes.Text = ""
        Me.lblOutrasOpcoes.Name = "lblOutrasOpcoes"
        Me.lblOutrasOpcoes.TabIndex = 14
        '
        'btnGuardar
        '
        Me.btnGuardar.CustomTemplate = "BTFlatFundoVermelho"
        Me.btnGuardar.Location = New System.Drawing.Point(278, 258)
        Me.btnGuardar.Size = New System.Drawing.Size(167, 23)
        Me.btnGuardar.Text = "Guardar"
        Me.btnGuardar.Name = "btnGuardar"
        Me.btnGuardar.TabIndex = 15
        '
        'JMunicipiosInserirEscolaCandidatura
        '
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtOrdem)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.cmbEscola)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.cmbCurso)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.txtOpcoes)
        Me.Controls.Add(Me.ckbIrmaos)
        Me.Controls.Add(Me.txtIrmaos)
        Me.Controls.Add(Me.ckbIPSS)
        Me.Controls.Add(Me.ckbREE)
        Me.Controls.Add(Me.ckbEEE)
        Me.Controls.Add(Me.ckbRA)
        Me.Controls.Add(Me.lblOutrasOpcoes)
        Me.Controls.Add(Me.btnGuardar)
        Me.CustomTemplate = "PopUpMove"
        Me.Size = New System.Drawing.Size(470, 330)
        Me.Text = "OPÇÃO DA CANDIDATURA"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label1 As Gizmox.WebGUI.Forms.Label
    Friend WithEvents txtOrdem As Gizmox.WebGUI.Forms.TextBox
    Friend WithEvents Label2 As Gizmox.WebGUI.Forms.Label
    Friend WithEvents cmbEscola As Gizmox.WebGUI.Forms.ComboBox
    Friend WithEvents Label3 As Gizmox.WebGUI.Forms.Label
    Friend WithEvents cmbCurso As Gizmox.WebGUI.Forms.ComboBox
    Friend WithEvents Label4 As Gizmox.WebGUI.Forms.Label
    Friend WithEvents txtOpcoes As Gizmox.WebGUI.Forms.TextBox
    Friend WithEvents ckbIrmaos As Gizmox.WebGUI.Forms.CheckBox
    Friend WithEvents txtIrmaos As Gizmox.WebGUI.Forms.TextBox
    Friend WithEvents ckbIPSS As Gizmox.WebGUI.Forms.CheckBox
    Friend WithEvents ckbREE As Gizmox.WebGUI.Forms.CheckBox
    Friend WithEvents ckbEEE As Gizmox.WebGUI.Forms.CheckBox
    Friend WithEvents ckbRA As Gizmox.WebGUI.Forms.CheckBox
    Friend WithEvents lblOutrasOpcoes As Gizmox.WebGUI.Forms.Label
    Friend WithEvents btnGuardar As Gizmox.WebGUI.Forms.Button
End Class
