<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmImportarCandidaturasPortalEscolas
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
        Me.btnEscolherFicheiro = New Gizmox.WebGUI.Forms.Button()
        Me.OpenFileDialog1 = New Gizmox.WebGUI.Forms.OpenFileDialog()
        Me.ProgrBar1 = New TaskBar.ProgrBar()
        Me.txtResultado = New Gizmox.WebGUI.Forms.TextBox()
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
        'btnEscolherFicheiro
        '
        Me.btnEscolherFicheiro.CustomTemplate = "TemporarioButton"
        Me.btnEscolherFicheiro.Location = New System.Drawing.Point(410, 7)
        Me.btnEscolherFicheiro.Size = New System.Drawing.Size(130, 23)
        Me.btnEscolherFicheiro.Text = "Escolher ficheiro"
        Me.btnEscolherFicheiro.Name = "btnEscolherFicheiro"
        Me.btnEscolherFicheiro.TabIndex = 1
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.Filter = "Folhas de cálculo (*.xlsx)|*.xlsx"
        Me.OpenFileDialog1.Title = "Ficheiro de candidaturas do portal (.xlsx)"
        '
        'ProgrBar1
        '
        Me.ProgrBar1.Location = New System.Drawing.Point(9, 40)
        Me.ProgrBar1.Size = New System.Drawing.Size(531, 40)
        Me.ProgrBar1.Name = "ProgrBar1"
        Me.ProgrBar1.TabIndex = 2
        '
        'txtResultado
        '
        Me.txtResultado.AllowDrag = False
        Me.txtResultado.CustomTemplate = "TemporarioTextBox"
        Me.txtResultado.Multiline = True
        Me.txtResultado.ReadOnly = True
        Me.txtResultado.Location = New System.Drawing.Point(9, 88)
        Me.txtResultado.Size = New System.Drawing.Size(531, 220)
        Me.txtResultado.Name = "txtResultado"
        Me.txtResultado.TabIndex = 3
        '
        'frmImportarCandidaturasPortalEscolas
        '
        Me.BackColor = System.Drawing.Color.LightSteelBlue
        Me.Controls.Add(Me.lblAnoCurricular)
        Me.Controls.Add(Me.btnEscolherFicheiro)
        Me.Controls.Add(Me.ProgrBar1)
        Me.Controls.Add(Me.txtResultado)
        Me.CustomTemplate = "PopUpMove"
        Me.Size = New System.Drawing.Size(560, 360)
        Me.Text = "Importar candidaturas do Portal das Matrículas"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblAnoCurricular As Gizmox.WebGUI.Forms.Label
    Friend WithEvents btnEscolherFicheiro As Gizmox.WebGUI.Forms.Button
    Friend WithEvents OpenFileDialog1 As Gizmox.WebGUI.Forms.OpenFileDialog
    Friend WithEvents ProgrBar1 As TaskBar.ProgrBar
    Friend WithEvents txtResultado As Gizmox.WebGUI.Forms.TextBox
End Class
