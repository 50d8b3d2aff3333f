<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class JSeleccaoDeCandidaturasComparacao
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
        Me.cmbOfertas = New Gizmox.WebGUI.Forms.ComboBox()
        Me.btnComparar = New Gizmox.WebGUI.Forms.Button()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.CustomTemplate = "TemporarioLegendas"
        Me.Label1.Location = New System.Drawing.Point(12, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(44, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Oferta"
        '
        'cmbOfertas
        '
        Me.cmbOfertas.AllowDrag = False
        Me.cmbOfertas.CustomTemplate = "TemporarioComboBox"
        Me.cmbOfertas.DropDownStyle = Gizmox.WebGUI.Forms.ComboBoxStyle.DropDownList
        Me.cmbOfertas.FormattingEnabled = True
        Me.cmbOfertas.Location = New System.Drawing.Point(62, 12)
        Me.cmbOfertas.Name = "cmbOfertas"
        Me.cmbOfertas.Size = New System.Drawing.Size(420, 21)
        Me.cmbOfertas.TabIndex = 1
        '
        'btnComparar
        '
        Me.btnComparar.Anchor = Gizmox.WebGUI.Forms.AnchorStyles.Bottom
        Me.btnComparar.CustomTemplate = "BTFlatFundoVermelho"
        Me.btnComparar.Location = New System.Drawing.Point(182, 48)
        Me.btnComparar.Name = "btnComparar"
        Me.btnComparar.Size = New System.Drawing.Size(130, 23)
        Me.btnComparar.TabIndex = 2
        Me.btnComparar.Text = "Comparar"
        '
        'JSeleccaoDeCandidaturasComparacao
        '
        Me.Controls.Add(Me.btnComparar)
        Me.Controls.Add(Me.cmbOfertas)
        Me.Controls.Add(Me.Label1)
        Me.CustomTemplate = "PopUpMove"
        Me.FormBorderStyle = Gizmox.WebGUI.Forms.FormBorderStyle.Sizable
        Me.Size = New System.Drawing.Size(500, 115)
        Me.Text = "Comparador de candidaturas"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label1 As Gizmox.WebGUI.Forms.Label
    Friend WithEvents cmbOfertas As Gizmox.WebGUI.Forms.ComboBox
    Friend WithEvents btnComparar As Gizmox.WebGUI.Forms.Button
End Class
