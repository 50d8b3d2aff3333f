' Stand-in for the suite's EnsinoBasico.MyMsg, its message box. As Visual WebGUI's message boxes
' do, it opens a window that is not modal and returns at once, so the code after the call runs
' first; YN calls its Yes or No callback when the user answers. The window is owned by the active
' form, so it stays above a modal dialog.
Namespace EnsinoBasico

    Public Class MyMsg
        Inherits Gizmox.WebGUI.Forms.Form

        Private ReadOnly mensagem As New System.Windows.Forms.Label With {.Dock = System.Windows.Forms.DockStyle.Fill, .Padding = New System.Windows.Forms.Padding(10)}
        Private ReadOnly botoes As New System.Windows.Forms.FlowLayoutPanel With {.Dock = System.Windows.Forms.DockStyle.Bottom, .Height = 36, .FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft}

        Private Sub New(texto As String)
            Text = "Mensagem"
            Size = New Size(420, 200)
            StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
            mensagem.Text = texto
            Controls.Add(mensagem)
            Controls.Add(botoes)
            Owner = System.Windows.Forms.Form.ActiveForm
        End Sub

        ''' <summary>The message the window shows.</summary>
        Public ReadOnly Property Texto As String
            Get
                Return mensagem.Text
            End Get
        End Property

        Private Sub AddBotao(texto As String, resposta As Action)
            Dim botao As New Gizmox.WebGUI.Forms.Button With {.Text = texto, .AutoSize = True}
            AddHandler botao.Click, Sub()
                                        Close()
                                        resposta?.Invoke()
                                    End Sub
            botoes.Controls.Add(botao)
        End Sub

        ''' <summary>Shows a warning and returns at once.</summary>
        Public Shared Sub W(text As String)
            Dim janela As New MyMsg(text)
            janela.AddBotao("OK", Nothing)
            janela.Show()
        End Sub

        ''' <summary>Asks a yes-or-no question and returns at once; the answer calls onYes or onNo.</summary>
        Public Shared Sub YN(text As String, onYes As Action, onNo As Action)
            Dim janela As New MyMsg(text)
            janela.AddBotao("Não", onNo)
            janela.AddBotao("Sim", onYes)
            janela.Show()
        End Sub

    End Class

End Namespace
