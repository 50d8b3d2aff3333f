' Stand-in for the suite's TaskBar.ProgrBar: a Visual WebGUI control that shows the progress of a
' long task as a bar and a text.
Namespace TaskBar

    Public Class ProgrBar
        Inherits Gizmox.WebGUI.Forms.UserControl

        Private ReadOnly barra As New System.Windows.Forms.ProgressBar With {.Dock = System.Windows.Forms.DockStyle.Top}
        Private ReadOnly texto As New System.Windows.Forms.Label With {.Dock = System.Windows.Forms.DockStyle.Fill}

        Public Sub New()
            Controls.Add(texto)
            Controls.Add(barra)
        End Sub

        Public Sub SetMinMaxProgressBar(minimo As Integer, maximo As Integer)
            barra.Minimum = minimo
            barra.Maximum = maximo
            barra.Value = minimo
        End Sub

        ''' <summary>Moves the bar to valor and shows the title and text.</summary>
        Public Sub ReportProgress(valor As Integer, titulo As String, mensagem As String)
            barra.Value = Math.Max(barra.Minimum, Math.Min(barra.Maximum, valor))
            texto.Text = If(String.IsNullOrEmpty(titulo), mensagem, titulo & ": " & mensagem)
            System.Windows.Forms.Application.DoEvents()
        End Sub

    End Class

End Namespace
