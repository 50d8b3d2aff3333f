<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class JEditarAreasInfluencia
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
        Me.cmbEscola = New Gizmox.WebGUI.Forms.ComboBox()
        Me.Label2 = New Gizmox.WebGUI.Forms.Label()
        Me.cmbResidenciaEE = New Gizmox.WebGUI.Forms.ComboBox()
        Me.Label3 = New Gizmox.WebGUI.Forms.Label()
        Me.cmbTrabalhoEE = New Gizmox.WebGUI.Forms.ComboBox()
        Me.Label4 = New Gizmox.WebGUI.Forms.Label()
        Me.cmbResidenciaAluno = New Gizmox.WebGUI.Forms.ComboBox()
        Me.btnGuardar = New Gizmox.WebGUI.Forms.Button()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.CustomTemplate = "TemporarioLegendas"
        Me.Label1.Location = New System.Drawing.Point(12, 15)
        Me.Label1.Size = New System.Drawing.Size(110, 13)
        Me.Label1.Text = "Escola"
        Me.Label1.Name = "Label1"
        Me.Label1.TabIndex = 0
        '
        'cmbEscola
        '
        Me.cmbEscola.AllowDrag = False
        Me.cmbEscola.CustomTemplate = "TemporarioComboBox"
        Me.cmbEscola.DropDownStyle = Gizmox.WebGUI.Forms.ComboBoxStyle.DropDownList
        Me.cmbEscola.Location = New System.Drawing.Point(130, 12)
        Me.cmbEscola.Size = New System.Drawing.Size(285, 21)
        Me.cmbEscola.Name = "cmbEscola"
        Me.cmbEscola.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.CustomTemplate = "TemporarioLegendas"
        Me.Label2.Location = New System.Drawing.Point(12, 45)
        Me.Label2.Size = New System.Drawing.Size(110, 13)
        Me.Label2.Text = "Residência EE"
        Me.Label2.Name = "Label2"
        Me.Label2.TabIndex = 2
        '
        'cmbResidenciaEE
        '
        Me.cmbResidenciaEE.AllowDrag = False
        Me.cmbResidenciaEE.CustomTemplate = "TemporarioComboBox"
        Me.cmbResidenciaEE.DropDownStyle = Gizmox.WebGUI.Forms.ComboBoxStyle.DropDownList
        Me.cmbResidenciaEE.Location = New System.Drawing.Point(130, 42)
        Me.cmbResidenciaEE.Size = New System.Drawing.Size(180, 21)
        Me.cmbResidenciaEE.Name = "cmbResidenciaEE"
        Me.cmbResidenciaEE.TabIndex = 3
        '
        'Label3
        '
        Me.Label3.CustomTemplate = "TemporarioLegendas"
        Me.Label3.Location = New System.Drawing.Point(12, 75)
        Me.Label3.Size = New System.Drawing.Size(110, 13)
        Me.Label3.Text = "Trabalho EE"
        Me.Label3.Name = "Label3"
        Me.Label3.TabIndex = 4
        '
        'cmbTrabalhoEE
        '
        Me.cmbTrabalhoEE.AllowDrag = False
        Me.cmbTrabalhoEE.CustomTemplate = "TemporarioComboBox"
        Me.cmbTrabalhoEE.DropDownStyle = Gizmox.WebGUI.Forms.ComboBoxStyle.DropDownList
        Me.cmbTrabalhoEE.Location = New System.Drawing.Point(130, 72)
        Me.cmbTrabalhoEE.Size = New System.Drawing.Size(180, 21)
        Me.cmbTrabalhoEE.Name = "cmbTrabalhoEE"
        Me.cmbTrabalhoEE.TabIndex = 5
        '
        'Label4
        '
        Me.Label4.CustomTemplate = "TemporarioLegendas"
        Me.Label4.Location = New System.Drawing.Point(12, 105)
        Me.Label4.Size = New System.Drawing.Size(110, 13)
        Me.Label4.Text = "Residência aluno"
        Me.Label4.Name = "Label4"
        Me.Label4.TabIndex = 6
        '
        'cmbResidenciaAluno
        '
        Me.cmbResidenciaAluno.AllowDrag = False
        Me.cmbResidenciaAluno.CustomTemplate = "TemporarioComboBox"
        Me.cmbResidenciaAluno.DropDownStyle = Gizmox.WebGUI.Forms.ComboBoxStyle.DropDownList
        Me.cmbResidenciaAluno.Location = New System.Drawing.Point(130, 102)
        Me.cmbResidenciaAluno.Size = New System.Drawing.Size(180, 21)
        Me.cmbResidenciaAluno.Name = "cmbResidenciaAluno"
        Me.cmbResidenciaAluno.TabIndex = 7
        '
        'btnGuardar
        '
        Me.btnGuardar.CustomTemplate = "BTFlatFundoVermelho"
        Me.btnGuardar.Location = New System.Drawing.Point(248, 135)
        Me.btnGuardar.Size = New System.Drawing.Size(167, 23)
        Me.btnGuardar.Text = "Guardar"
        Me.btnGuardar.Name = "btnGuardar"
        Me.btnGuardar.TabIndex = 8
        '
        'JEditarAreasInfluencia
        '
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cmbEscola)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.cmbResidenciaEE)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.cmbTrabalhoEE)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.cmbResidenciaAluno)
        Me.Controls.Add(Me.btnGuardar)
        Me.CustomTemplate = "PopUpMove"
        Me.Size = New System.Drawing.Size(440, 200)
        Me.Text = "ÁREAS DE INFLUÊNCIA"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label1 As Gizmox.WebGUI.Forms.Label
    Friend WithEvents cmbEscola As Gizmox.WebGUI.Forms.ComboBox
    Friend WithEvents Label2 As Gizmox.WebGUI.Forms.Label
    Friend WithEvents cmbResidenciaEE As Gizmox.WebGUI.Forms.ComboBox
    Friend WithEvents Label3 As Gizmox.WebGUI.Forms.Label
    Friend WithEvents cmbTrabalhoEE As Gizmox.WebGUI.Forms.ComboBox
    Friend WithEvents Label4 As Gizmox.WebGUI.Forms.Label
    Friend WithEvents cmbResidenciaAluno As Gizmox.WebGUI.Forms.ComboBox
    Friend WithEvents btnGuardar As Gizmox.WebGUI.Forms.Button
End Class
