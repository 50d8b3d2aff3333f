<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class JDocumentos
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
        Me.dgDocumentos = New Gizmox.WebGUI.Forms.DataGridView()
        Me.colNome = New Gizmox.WebGUI.Forms.DataGridViewTextBoxColumn()
        Me.colData = New Gizmox.WebGUI.Forms.DataGridViewTextBoxColumn()
        Me.btnDescarregar = New Gizmox.WebGUI.Forms.Button()
        CType(Me.dgDocumentos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'dgDocumentos
        '
        Me.dgDocumentos.AllowDrag = False
        Me.dgDocumentos.Anchor = CType((((Gizmox.WebGUI.Forms.AnchorStyles.Top Or Gizmox.WebGUI.Forms.AnchorStyles.Bottom) _
            Or Gizmox.WebGUI.Forms.AnchorStyles.Left) _
            Or Gizmox.WebGUI.Forms.AnchorStyles.Right), Gizmox.WebGUI.Forms.AnchorStyles)
        Me.dgDocumentos.ColumnHeadersHeightSizeMode = Gizmox.WebGUI.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgDocumentos.Columns.AddRange(New Gizmox.WebGUI.Forms.DataGridViewColumn() {Me.colNome, Me.colData})
        Me.dgDocumentos.CustomTemplate = "TemporarioNovoStyle"
        Me.dgDocumentos.Location = New System.Drawing.Point(9, 9)
        Me.dgDocumentos.Name = "dgDocumentos"
        Me.dgDocumentos.ReadOnly = True
        Me.dgDocumentos.Size = New System.Drawing.Size(468, 232)
        Me.dgDocumentos.UseInternalPaging = False
        Me.dgDocumentos.TabIndex = 0
        '
        'colNome
        '
        Me.colNome.AutoSizeMode = Gizmox.WebGUI.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colNome.HeaderText = "Lista"
        Me.colNome.Name = "colNome"
        '
        'colData
        '
        Me.colData.AutoSizeMode = Gizmox.WebGUI.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colData.HeaderText = "Data"
        Me.colData.Name = "colData"
        '
        'btnDescarregar
        '
        Me.btnDescarregar.Anchor = CType((Gizmox.WebGUI.Forms.AnchorStyles.Bottom Or Gizmox.WebGUI.Forms.AnchorStyles.Right), Gizmox.WebGUI.Forms.AnchorStyles)
        Me.btnDescarregar.CustomTemplate = "TemporarioButton"
        Me.btnDescarregar.Location = New System.Drawing.Point(377, 249)
        Me.btnDescarregar.Name = "btnDescarregar"
        Me.btnDescarregar.Size = New System.Drawing.Size(100, 23)
        Me.btnDescarregar.TabIndex = 1
        Me.btnDescarregar.Text = "Descarregar"
        '
        'JDocumentos
        '
        Me.BackColor = System.Drawing.Color.LightSteelBlue
        Me.Controls.Add(Me.dgDocumentos)
        Me.Controls.Add(Me.btnDescarregar)
        Me.CustomTemplate = "PopUpMove"
        Me.FormBorderStyle = Gizmox.WebGUI.Forms.FormBorderStyle.Sizable
        Me.Size = New System.Drawing.Size(486, 280)
        Me.Text = "Listas de colocação"
        CType(Me.dgDocumentos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents dgDocumentos As Gizmox.WebGUI.Forms.DataGridView
    Friend WithEvents colNome As Gizmox.WebGUI.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colData As Gizmox.WebGUI.Forms.DataGridViewTextBoxColumn
    Friend WithEvents btnDescarregar As Gizmox.WebGUI.Forms.Button
End Class
