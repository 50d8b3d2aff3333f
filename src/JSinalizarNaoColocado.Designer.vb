<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class JSinalizarNaoColocado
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
        Me.lblLinha = New Gizmox.WebGUI.Forms.Label()
        Me.btnSinalizar = New Gizmox.WebGUI.Forms.Button()
        Me.SuspendLayout()
        '
        'lblLinha
        '
        Me.lblLinha.CustomTemplate = "TemporarioLegendas"
        Me.lblLinha.Location = New System.Drawing.Point(12, 12)
        Me.lblLinha.Name = "lblLinha"
        Me.lblLinha.Size = New System.Drawing.Size(400, 40)
        Me.lblLinha.TabIndex = 0
        '
        'btnSinalizar
        '
        Me.btnSinalizar.CustomTemplate = "BTFlatFundoVermelho"
        Me.btnSinalizar.Location = New System.Drawing.Point(245, 60)
        Me.btnSinalizar.Name = "btnSinalizar"
        Me.btnSinalizar.Size = New System.Drawing.Size(167, 23)
        Me.btnSinalizar.TabIndex = 1
        Me.btnSinalizar.Text = "Sinalizar como não colocado"
        '
        'JSinalizarNaoColocado
        '
        Me.Controls.Add(Me.lblLinha)
        Me.Controls.Add(Me.btnSinalizar)
        Me.CustomTemplate = "PopUpMove"
        Me.Size = New System.Drawing.Size(430, 130)
        Me.Text = "SINALIZAR NÃO COLOCADO"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblLinha As Gizmox.WebGUI.Forms.Label
    Friend WithEvents btnSinalizar As Gizmox.WebGUI.Forms.Button
End Class
