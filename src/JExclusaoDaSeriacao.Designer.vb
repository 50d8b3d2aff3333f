<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class JExclusaoDaSeriacao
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
        Me.cmbMotivoDaExclusao = New Gizmox.WebGUI.Forms.ComboBox()
        Me.ckbExcluirDaSeriacao = New Gizmox.WebGUI.Forms.CheckBox()
        Me.btnGuardar = New Gizmox.WebGUI.Forms.Button()
        Me.lblAvisoAdiamento = New Gizmox.WebGUI.Forms.Label()
        Me.btnAdiarIngresso = New Gizmox.WebGUI.Forms.Button()
        Me.cmbAbonoFam = New Gizmox.WebGUI.Forms.ComboBox()
        Me.Label17 = New Gizmox.WebGUI.Forms.Label()
        Me.CKBReduzTurma = New Gizmox.WebGUI.Forms.CheckBox()
        Me.ckbCEI = New Gizmox.WebGUI.Forms.CheckBox()
        Me.ckbValidada = New Gizmox.WebGUI.Forms.CheckBox()
        Me.btFundir = New Gizmox.WebGUI.Forms.Button()
        Me.Label1 = New Gizmox.WebGUI.Forms.Label()
        Me.SuspendLayout()
        '
        'cmbMotivoDaExclusao
        '
        Me.cmbMotivoDaExclusao.AllowDrag = False
        Me.cmbMotivoDaExclusao.Anchor = CType((Gizmox.WebGUI.Forms.AnchorStyles.Bottom Or Gizmox.WebGUI.Forms.AnchorStyles.Left), Gizmox.WebGUI.Forms.AnchorStyles)
        Me.cmbMotivoDaExclusao.CustomTemplate = "TemporarioComboBox"
        Me.cmbMotivoDaExclusao.DropDownStyle = Gizmox.WebGUI.Forms.ComboBoxStyle.DropDownList
        Me.cmbMotivoDaExclusao.Enabled = false
        Me.cmbMotivoDaExclusao.FormattingEnabled = true
        Me.cmbMotivoDaExclusao.Location = New System.Drawing.Point(147, 43)
        Me.cmbMotivoDaExclusao.Name = "cmbMotivoDaExclusao"
        Me.cmbMotivoDaExclusao.Size = New System.Drawing.Size(386, 21)
        Me.cmbMotivoDaExclusao.TabIndex = 16
        '
        'ckbExcluirDaSeriacao
        '
        Me.ckbExcluirDaSeriacao.Anchor = CType((Gizmox.WebGUI.Forms.AnchorStyles.Bottom Or Gizmox.WebGUI.Forms.AnchorStyles.Left), Gizmox.WebGUI.Forms.AnchorStyles)
        Me.ckbExcluirDaSeriacao.CustomTemplate = "TemporarioCheckBox"
        Me.ckbExcluirDaSeriacao.Location = New System.Drawing.Point(6, 45)
        Me.ckbExcluirDaSeriacao.Name = "ckbExcluirDaSeriacao"
        Me.ckbExcluirDaSeriacao.Size = New System.Drawing.Size(138, 17)
        Me.ckbExcluirDaSeriacao.TabIndex = 11
        Me.ckbExcluirDaSeriacao.Text = "Excluída da seriação"
        '
        'btnGuardar
        '
        Me.btnGuardar.Anchor = Gizmox.WebGUI.Forms.AnchorStyles.Bottom
        Me.btnGuardar.CustomTemplate = "BTFlatFundoVermelho"
        Me.btnGuardar.Location = New System.Drawing.Point(366, 113)
        Me.btnGuardar.Name = "btnGuardar"
        Me.btnGuardar.Size = New System.Drawing.Size(167, 23)
        Me.btnGuardar.TabIndex = 35
        Me.btnGuardar.Text = "Guardar"
        '
        'lblAvisoAdiamento
        '
        Me.lblAvisoAdiamento.AutoSize = true
        Me.lblAvisoAdiamento.ForeColor = System.Drawing.Color.Maroon
        Me.lblAvisoAdiamento.Location = New System.Drawing.Point(12, 43)
        Me.lblAvisoAdiamento.Name = "lblAvisoAdiamento"
        Me.lblAvisoAdiamento.Size = New System.Drawing.Size(44, 13)
        Me.lblAvisoAdiamento.TabIndex = 33
        '
        'btnAdiarIngresso
        '
        Me.btnAdiarIngresso.Anchor = Gizmox.WebGUI.Forms.AnchorStyles.Bottom
        Me.btnAdiarIngresso.CustomTemplate = "BTFlatFundoLaranja"
        Me.btnAdiarIngresso.Location = New System.Drawing.Point(7, 113)
        Me.btnAdiarIngresso.Name = "btnAdiarIngresso"
        Me.btnAdiarIngresso.Size = New System.Drawing.Size(172, 23)
        Me.btnAdiarIngresso.TabIndex = 35
        Me.btnAdiarIngresso.Text = "Adiar ingresso"
        Me.btnAdiarIngresso.Visible = false
        '
        'cmbAbonoFam
        '
        Me.cmbAbonoFam.AllowDrag = False
        Me.cmbAbonoFam.Anchor = CType((Gizmox.WebGUI.Forms.AnchorStyles.Bottom Or Gizmox.WebGUI.Forms.AnchorStyles.Left), Gizmox.WebGUI.Forms.AnchorStyles)
        Me.cmbAbonoFam.CustomTemplate = "TemporarioComboBox"
        Me.cmbAbonoFam.DropDownStyle = Gizmox.WebGUI.Forms.ComboBoxStyle.DropDownList
        Me.cmbAbonoFam.FormattingEnabled = true
        Me.cmbAbonoFam.Location = New System.Drawing.Point(454, 77)
        Me.cmbAbonoFam.Name = "cmbAbonoFam"
        Me.cmbAbonoFam.Size = New System.Drawing.Size(79, 21)
        Me.cmbAbonoFam.TabIndex = 16
        '
        'Label17
        '
        Me.Label17.Anchor = CType((Gizmox.WebGUI.Forms.AnchorStyles.Bottom Or Gizmox.WebGUI.Forms.AnchorStyles.Left), Gizmox.WebGUI.Forms.AnchorStyles)
        Me.Label17.AutoSize = true
        Me.Label17.CustomTemplate = "TemporarioLegendas"
        Me.Label17.Location = New System.Drawing.Point(331, 81)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(149, 13)
        Me.Label17.TabIndex = 30
        Me.Label17.Text = "Escalão abono família"
        '
        'CKBReduzTurma
        '
        Me.CKBReduzTurma.Anchor = CType((Gizmox.WebGUI.Forms.AnchorStyles.Bottom Or Gizmox.WebGUI.Forms.AnchorStyles.Left), Gizmox.WebGUI.Forms.AnchorStyles)
        Me.CKBReduzTurma.AutoSize = true
        Me.CKBReduzTurma.CustomTemplate = "TemporarioCheckBox"
        Me.CKBReduzTurma.Location = New System.Drawing.Point(6, 79)
        Me.CKBReduzTurma.Name = "CKBReduzTurma"
        Me.CKBReduzTurma.Size = New System.Drawing.Size(87, 17)
        Me.CKBReduzTurma.TabIndex = 13
        Me.CKBReduzTurma.Text = "Reduz turma"
        '
        'ckbCEI
        '
        Me.ckbCEI.Anchor = CType((Gizmox.WebGUI.Forms.AnchorStyles.Bottom Or Gizmox.WebGUI.Forms.AnchorStyles.Left), Gizmox.WebGUI.Forms.AnchorStyles)
        Me.ckbCEI.AutoSize = true
        Me.ckbCEI.CustomTemplate = "TemporarioCheckBox"
        Me.ckbCEI.Location = New System.Drawing.Point(147, 79)
        Me.ckbCEI.Name = "ckbCEI"
        Me.ckbCEI.Size = New System.Drawing.Size(43, 17)
        Me.ckbCEI.TabIndex = 12
        Me.ckbCEI.Text = "CEI"
        '
        'ckbValidada
        '
        Me.ckbValidada.AutoSize = true
        Me.ckbValidada.CustomTemplate = "TemporarioCheckBox"
        Me.ckbValidada.Location = New System.Drawing.Point(437, 11)
        Me.ckbValidada.Name = "ckbValidada"
        Me.ckbValidada.Size = New System.Drawing.Size(94, 17)
        Me.ckbValidada.TabIndex = 35
        Me.ckbValidada.Text = "Ficha validada"
        '
        'btFundir
        '
        Me.btFundir.Anchor = Gizmox.WebGUI.Forms.AnchorStyles.Bottom
        Me.btFundir.CustomTemplate = "BTFlatFundoLaranja"
        Me.btFundir.Location = New System.Drawing.Point(186, 113)
        Me.btFundir.Name = "btFundir"
        Me.btFundir.Size = New System.Drawing.Size(172, 23)
        Me.btFundir.TabIndex = 35
        Me.btFundir.Text = "Fundir candidatura (*)"
        '
        'Label1
        '
        Me.Label1.Anchor = CType((Gizmox.WebGUI.Forms.AnchorStyles.Bottom Or Gizmox.WebGUI.Forms.AnchorStyles.Left), Gizmox.WebGUI.Forms.AnchorStyles)
        Me.Label1.AutoSize = true
        Me.Label1.CustomTemplate = "TemporarioLegendas"
        Me.Label1.Location = New System.Drawing.Point(9, 148)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(149, 13)
        Me.Label1.TabIndex = 30
        Me.Label1.Text = "(*) Fundir com a candidatura do Portal das Matrículas"
        '
        'JExclusaoDaSeriacao
        '
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btFundir)
        Me.Controls.Add(Me.ckbValidada)
        Me.Controls.Add(Me.ckbCEI)
        Me.Controls.Add(Me.CKBReduzTurma)
        Me.Controls.Add(Me.Label17)
        Me.Controls.Add(Me.cmbAbonoFam)
        Me.Controls.Add(Me.btnAdiarIngresso)
        Me.Controls.Add(Me.lblAvisoAdiamento)
        Me.Controls.Add(Me.btnGuardar)
        Me.Controls.Add(Me.ckbExcluirDaSeriacao)
        Me.Controls.Add(Me.cmbMotivoDaExclusao)
        Me.CustomTemplate = "PopUpMove"
        Me.FormBorderStyle = Gizmox.WebGUI.Forms.FormBorderStyle.Sizable
        Me.Size = New System.Drawing.Size(540, 170)
        Me.Text = "Validar candidatura de continuação"
        Me.ResumeLayout(false)

End Sub
    Friend WithEvents cmbMotivoDaExclusao As Gizmox.WebGUI.Forms.ComboBox
    Friend WithEvents ckbExcluirDaSeriacao As Gizmox.WebGUI.Forms.CheckBox
    Friend WithEvents btnGuardar As Gizmox.WebGUI.Forms.Button
    Friend WithEvents lblAvisoAdiamento As Gizmox.WebGUI.Forms.Label
    Friend WithEvents btnAdiarIngresso As Gizmox.WebGUI.Forms.Button
    Friend WithEvents cmbAbonoFam As Gizmox.WebGUI.Forms.ComboBox
    Friend WithEvents Label17 As Gizmox.WebGUI.Forms.Label
    Friend WithEvents CKBReduzTurma As Gizmox.WebGUI.Forms.CheckBox
    Friend WithEvents ckbCEI As Gizmox.WebGUI.Forms.CheckBox
    Friend WithEvents ckbValidada As Gizmox.WebGUI.Forms.CheckBox
    Friend WithEvents btFundir As Gizmox.WebGUI.Forms.Button
    Friend WithEvents Label1 As Gizmox.WebGUI.Forms.Label
End Class
