<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class JComparadorCandidaturas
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
        Dim DataGridViewCellStyle1 As Gizmox.WebGUI.Forms.DataGridViewCellStyle = New Gizmox.WebGUI.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As Gizmox.WebGUI.Forms.DataGridViewCellStyle = New Gizmox.WebGUI.Forms.DataGridViewCellStyle()
        Me.dgComparador = New Gizmox.WebGUI.Forms.DataGridView()
        Me.colCriterios = New Gizmox.WebGUI.Forms.DataGridViewTextBoxColumn()
        CType(Me.dgComparador, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'dgComparador
        '
        Me.dgComparador.AllowDrag = False
        Me.dgComparador.Anchor = CType((((Gizmox.WebGUI.Forms.AnchorStyles.Top Or Gizmox.WebGUI.Forms.AnchorStyles.Bottom) _
            Or Gizmox.WebGUI.Forms.AnchorStyles.Left) _
            Or Gizmox.WebGUI.Forms.AnchorStyles.Right), Gizmox.WebGUI.Forms.AnchorStyles)
        Me.dgComparador.AutoSizeRowsMode = Gizmox.WebGUI.Forms.DataGridViewAutoSizeRowsMode.AllCells
        Me.dgComparador.ColumnHeadersHeightSizeMode = Gizmox.WebGUI.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgComparador.Columns.AddRange(New Gizmox.WebGUI.Forms.DataGridViewColumn() {Me.colCriterios})
        Me.dgComparador.CustomTemplate = "TemporarioNovoStyle"
        Me.dgComparador.Location = New System.Drawing.Point(9, 9)
        Me.dgComparador.Name = "dgComparador"
        DataGridViewCellStyle1.FormatProvider = New System.Globalization.CultureInfo("pt-PT")
        DataGridViewCellStyle1.WrapMode = Gizmox.WebGUI.Forms.DataGridViewTriState.[True]
        Me.dgComparador.RowsDefaultCellStyle = DataGridViewCellStyle1
        Me.dgComparador.RowTemplate.DefaultCellStyle.FormatProvider = New System.Globalization.CultureInfo("pt-PT")
        Me.dgComparador.Size = New System.Drawing.Size(968, 432)
        Me.dgComparador.UseInternalPaging = False
        Me.dgComparador.TabIndex = 0
        '
        'colCriterios
        '
        Me.colCriterios.AutoSizeMode = Gizmox.WebGUI.Forms.DataGridViewAutoSizeColumnMode.AllCells
        DataGridViewCellStyle2.FormatProvider = New System.Globalization.CultureInfo("pt-PT")
        DataGridViewCellStyle2.WrapMode = Gizmox.WebGUI.Forms.DataGridViewTriState.[True]
        Me.colCriterios.DefaultCellStyle = DataGridViewCellStyle2
        Me.colCriterios.HeaderText = "Critérios"
        Me.colCriterios.Name = "colCriterios"
        '
        'JComparadorCandidaturas
        '
        Me.BackColor = System.Drawing.Color.LightSteelBlue
        Me.Controls.Add(Me.dgComparador)
        Me.CustomTemplate = "PopUpMove"
        Me.FormBorderStyle = Gizmox.WebGUI.Forms.FormBorderStyle.Sizable
        Me.Size = New System.Drawing.Size(986, 450)
        Me.Text = "Comparador de candidaturas"
        CType(Me.dgComparador, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents dgComparador As Gizmox.WebGUI.Forms.DataGridView
    Friend WithEvents colCriterios As Gizmox.WebGUI.Forms.DataGridViewTextBoxColumn
End Class
