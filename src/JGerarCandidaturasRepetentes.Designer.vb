<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class JGerarCandidaturasRepetentes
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
        Me.lblAnoCurricular = New Gizmox.WebGUI.Forms.Label()
        Me.btnGerar = New Gizmox.WebGUI.Forms.Button()
        Me.ProgrBar1 = New TaskBar.ProgrBar()
        Me.lblResultado = New Gizmox.WebGUI.Forms.Label()
        Me.SuspendLayout()
        '
        'lblAnoCurricular
        '
        Me.lblAnoCurricular.AutoSize = True
        Me.lblAnoCurricular.CustomTemplate = "TemporarioLegendas"
        Me.lblAnoCurricular.Location = New System.Drawing.Point(9, 12)
        Me.lblAnoCurricular.Name = "lblAnoCurricular"
        Me.lblAnoCurricular.TabIndex = 0
        '
        'btnGerar
        '
        Me.btnGerar.CustomTemplate = "TemporarioButton"
        Me.btnGerar.Location = New System.Drawing.Point(330, 7)
        Me.btnGerar.Size = New System.Drawing.Size(110, 23)
        Me.btnGerar.Text = "Gerar candidaturas"
        Me.btnGerar.Name = "btnGerar"
        Me.btnGerar.TabIndex = 1
        '
        'ProgrBar1
        '
        Me.ProgrBar1.Location = New System.Drawing.Point(9, 40)
        Me.ProgrBar1.Size = New System.Drawing.Size(431, 40)
        Me.ProgrBar1.Name = "ProgrBar1"
        Me.ProgrBar1.TabIndex = 2
        '
        'lblResultado
        '
        Me.lblResultado.AutoSize = True
        Me.lblResultado.CustomTemplate = "TemporarioLegendas"
        Me.lblResultado.Location = New System.Drawing.Point(9, 90)
        Me.lblResultado.Name = "lblResultado"
        Me.lblResultado.TabIndex = 3
        '
        'JGerarCandidaturasRepetentes
        '
        Me.BackColor = System.Drawing.Color.LightSteelBlue
        Me.Controls.Add(Me.lblAnoCurricular)
        Me.Controls.Add(Me.btnGerar)
        Me.Controls.Add(Me.ProgrBar1)
        Me.Controls.Add(Me.lblResultado)
        Me.CustomTemplate = "PopUpMove"
        Me.Size = New System.Drawing.Size(460, 170)
        Me.Text = "Candidaturas de continuação"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblAnoCurricular As Gizmox.WebGUI.Forms.Label
    Friend WithEvents btnGerar As Gizmox.WebGUI.Forms.Button
    Friend WithEvents ProgrBar1 As TaskBar.ProgrBar
    Friend WithEvents lblResultado As Gizmox.WebGUI.Forms.Label
End Class
