<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class JCandidaturasMudancaCurso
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
        Me.Label1 = New Gizmox.WebGUI.Forms.Label()
        Me.txtProcesso = New Gizmox.WebGUI.Forms.TextBox()
        Me.btnCarregar = New Gizmox.WebGUI.Forms.Button()
        Me.lblAluno = New Gizmox.WebGUI.Forms.Label()
        Me.Label2 = New Gizmox.WebGUI.Forms.Label()
        Me.cmbCurso = New Gizmox.WebGUI.Forms.ComboBox()
        Me.Label3 = New Gizmox.WebGUI.Forms.Label()
        Me.txtDisciplinas = New Gizmox.WebGUI.Forms.TextBox()
        Me.Label4 = New Gizmox.WebGUI.Forms.Label()
        Me.cmbEscola = New Gizmox.WebGUI.Forms.ComboBox()
        Me.btnEnviar = New Gizmox.WebGUI.Forms.Button()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.CustomTemplate = "TemporarioLegendas"
        Me.Label1.Location = New System.Drawing.Point(9, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(120, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "N.º de processo"
        '
        'txtProcesso
        '
        Me.txtProcesso.AllowDrag = False
        Me.txtProcesso.CustomTemplate = "TemporarioTextBox"
        Me.txtProcesso.Location = New System.Drawing.Point(147, 12)
        Me.txtProcesso.Name = "txtProcesso"
        Me.txtProcesso.Size = New System.Drawing.Size(100, 20)
        Me.txtProcesso.TabIndex = 1
        '
        'btnCarregar
        '
        Me.btnCarregar.CustomTemplate = "BTFlatFundoLaranja"
        Me.btnCarregar.Location = New System.Drawing.Point(255, 10)
        Me.btnCarregar.Name = "btnCarregar"
        Me.btnCarregar.Size = New System.Drawing.Size(100, 23)
        Me.btnCarregar.TabIndex = 2
        Me.btnCarregar.Text = "Carregar"
        '
        'lblAluno
        '
        Me.lblAluno.AutoSize = True
        Me.lblAluno.Location = New System.Drawing.Point(363, 15)
        Me.lblAluno.Name = "lblAluno"
        Me.lblAluno.Size = New System.Drawing.Size(170, 13)
        Me.lblAluno.TabIndex = 3
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.CustomTemplate = "TemporarioLegendas"
        Me.Label2.Location = New System.Drawing.Point(9, 47)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(120, 13)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Curso"
        '
        'cmbCurso
        '
        Me.cmbCurso.AllowDrag = False
        Me.cmbCurso.CustomTemplate = "TemporarioComboBox"
        Me.cmbCurso.DropDownStyle = Gizmox.WebGUI.Forms.ComboBoxStyle.DropDownList
        Me.cmbCurso.Location = New System.Drawing.Point(147, 44)
        Me.cmbCurso.Name = "cmbCurso"
        Me.cmbCurso.Size = New System.Drawing.Size(386, 21)
        Me.cmbCurso.TabIndex = 5
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.CustomTemplate = "TemporarioLegendas"
        Me.Label3.Location = New System.Drawing.Point(9, 79)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(120, 13)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "Disciplinas de opção"
        '
        'txtDisciplinas
        '
        Me.txtDisciplinas.AllowDrag = False
        Me.txtDisciplinas.CustomTemplate = "TemporarioTextBox"
        Me.txtDisciplinas.Location = New System.Drawing.Point(147, 76)
        Me.txtDisciplinas.Name = "txtDisciplinas"
        Me.txtDisciplinas.Size = New System.Drawing.Size(386, 20)
        Me.txtDisciplinas.TabIndex = 7
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.CustomTemplate = "TemporarioLegendas"
        Me.Label4.Location = New System.Drawing.Point(9, 111)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(120, 13)
        Me.Label4.TabIndex = 8
        Me.Label4.Text = "Escola"
        '
        'cmbEscola
        '
        Me.cmbEscola.AllowDrag = False
        Me.cmbEscola.CustomTemplate = "TemporarioComboBox"
        Me.cmbEscola.DropDownStyle = Gizmox.WebGUI.Forms.ComboBoxStyle.DropDownList
        Me.cmbEscola.Location = New System.Drawing.Point(147, 108)
        Me.cmbEscola.Name = "cmbEscola"
        Me.cmbEscola.Size = New System.Drawing.Size(386, 21)
        Me.cmbEscola.TabIndex = 9
        '
        'btnEnviar
        '
        Me.btnEnviar.CustomTemplate = "BTFlatFundoVermelho"
        Me.btnEnviar.Enabled = False
        Me.btnEnviar.Location = New System.Drawing.Point(366, 143)
        Me.btnEnviar.Name = "btnEnviar"
        Me.btnEnviar.Size = New System.Drawing.Size(167, 23)
        Me.btnEnviar.TabIndex = 10
        Me.btnEnviar.Text = "Enviar candidatura"
        '
        'JCandidaturasMudancaCurso
        '
        Me.Controls.Add(Me.btnEnviar)
        Me.Controls.Add(Me.cmbEscola)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.txtDisciplinas)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.cmbCurso)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.lblAluno)
        Me.Controls.Add(Me.btnCarregar)
        Me.Controls.Add(Me.txtProcesso)
        Me.Controls.Add(Me.Label1)
        Me.CustomTemplate = "PopUpMove"
        Me.FormBorderStyle = Gizmox.WebGUI.Forms.FormBorderStyle.Sizable
        Me.Size = New System.Drawing.Size(545, 180)
        Me.Text = "Candidatura de mudança de curso"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label1 As Gizmox.WebGUI.Forms.Label
    Friend WithEvents txtProcesso As Gizmox.WebGUI.Forms.TextBox
    Friend WithEvents btnCarregar As Gizmox.WebGUI.Forms.Button
    Friend WithEvents lblAluno As Gizmox.WebGUI.Forms.Label
    Friend WithEvents Label2 As Gizmox.WebGUI.Forms.Label
    Friend WithEvents cmbCurso As Gizmox.WebGUI.Forms.ComboBox
    Friend WithEvents Label3 As Gizmox.WebGUI.Forms.Label
    Friend WithEvents txtDisciplinas As Gizmox.WebGUI.Forms.TextBox
    Friend WithEvents Label4 As Gizmox.WebGUI.Forms.Label
    Friend WithEvents cmbEscola As Gizmox.WebGUI.Forms.ComboBox
    Friend WithEvents btnEnviar As Gizmox.WebGUI.Forms.Button
End Class
