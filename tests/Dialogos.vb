Imports System.Reflection
Imports System.Runtime.ExceptionServices
Imports System.Windows.Forms

''' <summary>
''' The tests' hand in the program's windows: a modal dialog, which blocks the call that opens it,
''' is worked on from the dialog's own message loop; the message windows of EnsinoBasico.MyMsg,
''' which do not block, are read and answered.
''' </summary>
Public Module Dialogos

    ''' <summary>
    ''' Calls abre, which opens a dialog of type T with ShowDialog; once the dialog is shown, acao
    ''' works in it, and the dialog is closed if acao left it open. A failure in acao fails the test
    ''' after the dialog is closed; so does a dialog that never opened.
    ''' </summary>
    Public Sub NoDialogo(Of T As Form)(abre As Action, acao As Action(Of T))
        Dim erro As Exception = Nothing
        Dim aberto As Boolean
        Dim handler As EventHandler = Nothing
        handler = Sub(sender, e)
                      Dim dialogo = Application.OpenForms.OfType(Of T)().LastOrDefault(Function(f) f.Visible AndAlso f.Modal)
                      If dialogo Is Nothing Then Return
                      RemoveHandler Application.Idle, handler
                      aberto = True
                      Try
                          acao(dialogo)
                      Catch ex As Exception
                          erro = ex
                      Finally
                          If Not dialogo.IsDisposed AndAlso dialogo.Visible Then dialogo.Close()
                      End Try
                  End Sub
        AddHandler Application.Idle, handler
        Try
            abre()
        Finally
            RemoveHandler Application.Idle, handler
        End Try
        If erro IsNot Nothing Then ExceptionDispatchInfo.Capture(erro).Throw()
        Assert.True(aberto, "The dialog " & GetType(T).Name & " did not open.")
    End Sub

    ''' <summary>A click on a cell of the grid, as the grid raises it.</summary>
    Public Sub Clica(grid As DataGridView, coluna As Integer, linha As Integer)
        GetType(DataGridView).GetMethod("OnCellClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(grid, {New DataGridViewCellEventArgs(coluna, linha)})
    End Sub

    ''' <summary>A click on the link's first link, as the link label raises it.</summary>
    Public Sub ClicaLink(link As LinkLabel)
        GetType(LinkLabel).GetMethod("OnLinkClicked", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(link, {New LinkLabelLinkClickedEventArgs(link.Links(0))})
    End Sub

    ''' <summary>Types the path into the file dialog (Mono's own form) and opens it.</summary>
    Public Sub EscolheFicheiro(dialogo As Form, caminho As String)
        For Each caixa In Todos(Of ComboBox)(dialogo).Where(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown)
            caixa.Text = caminho
        Next
        Todos(Of Button)(dialogo).First(Function(b) b.Text.Replace("&", "") = "Open").PerformClick()
    End Sub

    ''' <summary>The texts of the message windows open now.</summary>
    Public Function Mensagens() As List(Of String)
        Return Application.OpenForms.OfType(Of EnsinoBasico.MyMsg)().Select(Function(m) m.Texto).ToList()
    End Function

    ''' <summary>Answers the newest message window with the button of this text ("OK", "Sim", "Não").</summary>
    Public Sub Responde(botao As String)
        Dim janela = Application.OpenForms.OfType(Of EnsinoBasico.MyMsg)().Last()
        Todos(Of Button)(janela).First(Function(b) b.Text = botao).PerformClick()
    End Sub

    ''' <summary>Closes every message window left open.</summary>
    Public Sub FechaMensagens()
        For Each janela In Application.OpenForms.OfType(Of EnsinoBasico.MyMsg)().ToList()
            janela.Close()
        Next
    End Sub

    ''' <summary>Every control of type T inside the container, at any depth.</summary>
    Public Function Todos(Of T As Control)(container As Control) As List(Of T)
        Dim achados As New List(Of T)
        For Each filho As Control In container.Controls
            If TypeOf filho Is T Then achados.Add(DirectCast(filho, T))
            achados.AddRange(Todos(Of T)(filho))
        Next
        Return achados
    End Function

End Module
