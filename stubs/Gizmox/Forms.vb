' Stand-in for Visual WebGUI's Gizmox.WebGUI.Forms (the web framework that copies the Windows
' Forms API): each control derives from its System.Windows.Forms namesake and adds only the
' Visual WebGUI members that the program uses. Events whose handlers take a Visual WebGUI
' argument type are raised again with that type.
Namespace Gizmox.WebGUI.Forms

    Public Class Control
        Inherits System.Windows.Forms.Control
        Public Property CustomTemplate As String = ""

        ''' <summary>Visual WebGUI drops the control's client-side actions; a desktop control has none.</summary>
        Public Sub UnregisterClientAction()
        End Sub
    End Class

    Public Class Form
        Inherits System.Windows.Forms.Form
        Public Property CustomTemplate As String = ""

        Public Shadows Event FormClosing(sender As Object, e As FormClosingEventArgs)
        Public Shadows Event FormClosed(sender As Object, e As FormClosedEventArgs)

        Protected Overrides Sub OnFormClosing(e As System.Windows.Forms.FormClosingEventArgs)
            MyBase.OnFormClosing(e)
            Dim args As New FormClosingEventArgs(e.CloseReason, e.Cancel)
            RaiseEvent FormClosing(Me, args)
            e.Cancel = args.Cancel
        End Sub

        Protected Overrides Sub OnFormClosed(e As System.Windows.Forms.FormClosedEventArgs)
            MyBase.OnFormClosed(e)
            RaiseEvent FormClosed(Me, New FormClosedEventArgs(e.CloseReason))
        End Sub

        Private emDialogo As Boolean
        Private descartarNoFim As Boolean

        ''' <summary>
        ''' Modal, as in Windows Forms. Visual WebGUI's returns at once, so the program may close and
        ''' dispose a dialog from inside another one it opened; that dispose waits until this
        ''' dialog's loop has ended (Mono's loop never ends on a form disposed inside it).
        ''' </summary>
        Public Shadows Function ShowDialog() As System.Windows.Forms.DialogResult
            emDialogo = True
            Try
                Return MyBase.ShowDialog()
            Finally
                emDialogo = False
                If descartarNoFim Then Dispose()
            End Try
        End Function

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing AndAlso emDialogo Then
                descartarNoFim = True
                Return
            End If
            MyBase.Dispose(disposing)
        End Sub
    End Class

    Public Class UserControl
        Inherits System.Windows.Forms.UserControl
        Public Property CustomTemplate As String = ""
        Public Property CustomStyle As String = ""
    End Class

    Public Class Label
        Inherits System.Windows.Forms.Label
        Public Property CustomTemplate As String = ""
    End Class

    Public Class LinkLabel
        Inherits System.Windows.Forms.LinkLabel
        ''' <summary>Visual WebGUI handles a link in the browser when True; here every click reaches the server code.</summary>
        Public Property ClientMode As Boolean

        Public Shadows Event LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs)

        Protected Overrides Sub OnLinkClicked(e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
            MyBase.OnLinkClicked(e)
            RaiseEvent LinkClicked(Me, New LinkLabelLinkClickedEventArgs(e.Link, e.Button))
        End Sub
    End Class

    Public Class Button
        Inherits System.Windows.Forms.Button
        Public Property CustomTemplate As String = ""
    End Class

    Public Class CheckBox
        Inherits System.Windows.Forms.CheckBox
        Public Property CustomTemplate As String = ""
    End Class

    Public Class RadioButton
        Inherits System.Windows.Forms.RadioButton
    End Class

    Public Class TextBox
        Inherits System.Windows.Forms.TextBox
        Public Property CustomTemplate As String = ""
        Public Property AllowDrag As Boolean

        ''' <summary>Raised when Enter is pressed in the box.</summary>
        Public Event EnterKeyDown(objSender As Object, objArgs As KeyEventArgs)

        Protected Overrides Sub OnKeyDown(e As System.Windows.Forms.KeyEventArgs)
            MyBase.OnKeyDown(e)
            If e.KeyCode = System.Windows.Forms.Keys.Enter Then RaiseEvent EnterKeyDown(Me, New KeyEventArgs(e.KeyData))
        End Sub
    End Class

    Public Class MaskedTextBox
        Inherits System.Windows.Forms.MaskedTextBox
        Public Property CustomTemplate As String = ""
        Public Property CustomStyle As String = ""
        Public Property AllowDrag As Boolean

        ''' <summary>Nothing is an empty text, as in Windows Forms (Mono's masked box throws on it).</summary>
        Public Overrides Property Text As String
            Get
                Return MyBase.Text
            End Get
            Set(value As String)
                MyBase.Text = If(value, "")
            End Set
        End Property
    End Class

    Public Class ComboBox
        Inherits System.Windows.Forms.ComboBox
        Public Property CustomTemplate As String = ""
        Public Property AllowDrag As Boolean
    End Class

    Public Class ListBox
        Inherits System.Windows.Forms.ListBox
    End Class

    Public Class CheckedListBox
        Inherits System.Windows.Forms.CheckedListBox
    End Class

    Public Class Panel
        Inherits System.Windows.Forms.Panel
    End Class

    Public Class FlowLayoutPanel
        Inherits System.Windows.Forms.FlowLayoutPanel
    End Class

    Public Class GroupBox
        Inherits System.Windows.Forms.GroupBox
        Public Property CustomTemplate As String = ""
    End Class

    ''' <summary>
    ''' Visual WebGUI's TabControl is one of its Controls, so here it is a Control that holds a
    ''' Windows Forms TabControl: the pages added to its Controls go there.
    ''' </summary>
    Public Class TabControl
        Inherits Control
        Implements System.ComponentModel.ISupportInitialize
        Private ReadOnly tabs As New System.Windows.Forms.TabControl With {.Dock = System.Windows.Forms.DockStyle.Fill}

        Public Sub New()
            Controls.Add(tabs)
        End Sub

        Public ReadOnly Property TabPages As System.Windows.Forms.TabControl.TabPageCollection
            Get
                Return tabs.TabPages
            End Get
        End Property

        Public Property SelectedIndex As Integer
            Get
                Return tabs.SelectedIndex
            End Get
            Set(value As Integer)
                tabs.SelectedIndex = value
            End Set
        End Property

        Public Property SelectedItem As System.Windows.Forms.TabPage
            Get
                Return tabs.SelectedTab
            End Get
            Set(value As System.Windows.Forms.TabPage)
                tabs.SelectedTab = value
            End Set
        End Property

        Protected Overrides Function CreateControlsInstance() As System.Windows.Forms.Control.ControlCollection
            Return New PageCollection(Me)
        End Function

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        End Sub

        Private Class PageCollection
            Inherits System.Windows.Forms.Control.ControlCollection

            Public Sub New(owner As TabControl)
                MyBase.New(owner)
            End Sub

            Public Overrides Sub Add(value As System.Windows.Forms.Control)
                If TypeOf value Is System.Windows.Forms.TabPage Then
                    DirectCast(Owner, TabControl).tabs.TabPages.Add(value)
                Else
                    MyBase.Add(value)
                End If
            End Sub
        End Class
    End Class

    Public Class TabPage
        Inherits System.Windows.Forms.TabPage
    End Class

    Public Class ToolTip
        Inherits System.Windows.Forms.ToolTip
    End Class

    Public Class ListView
        Inherits System.Windows.Forms.ListView
    End Class

    Public Class ListViewItem
        Inherits System.Windows.Forms.ListViewItem

        ''' <summary>A sub-item that shows a control.</summary>
        Public Class ListViewSubControlItem
            Inherits System.Windows.Forms.ListViewItem.ListViewSubItem
            Public Property Control As Control
        End Class
    End Class

    ''' <summary>An item that shows a panel.</summary>
    Public Class ListViewPanelItem
        Inherits ListViewItem
        Public Property Panel As Control
    End Class

    ''' <summary>
    ''' Visual WebGUI's upload dialog: the chosen files arrive in Files and FileOk is raised. On
    ''' the desktop the chosen file is used where it lies. The dialog opens in the working folder
    ''' (Mono's would start in a remembered folder that may not exist, and stop on a message).
    ''' </summary>
    Public Class OpenFileDialog
        Inherits System.ComponentModel.Component
        Public Property Title As String = ""
        Public Property Filter As String = ""
        Public ReadOnly Property Files As New List(Of Gizmox.WebGUI.Common.Resources.HttpPostedFileHandle)
        Public Event FileOk As System.ComponentModel.CancelEventHandler

        Public Function ShowDialog() As System.Windows.Forms.DialogResult
            Using dialog As New System.Windows.Forms.OpenFileDialog With {.Title = Title, .Filter = Filter, .InitialDirectory = Environment.CurrentDirectory}
                Dim result = dialog.ShowDialog()
                Files.Clear()
                If result = System.Windows.Forms.DialogResult.OK Then
                    Files.Add(New Gizmox.WebGUI.Common.Resources.HttpPostedFileHandle(dialog.FileName, dialog.FileName))
                    RaiseEvent FileOk(Me, New System.ComponentModel.CancelEventArgs())
                End If
                Return result
            End Using
        End Function
    End Class

    Public Class FormClosingEventArgs
        Inherits System.Windows.Forms.FormClosingEventArgs
        Public Sub New(closeReason As System.Windows.Forms.CloseReason, cancel As Boolean)
            MyBase.New(closeReason, cancel)
        End Sub
    End Class

    Public Class FormClosedEventArgs
        Inherits System.Windows.Forms.FormClosedEventArgs
        Public Sub New(closeReason As System.Windows.Forms.CloseReason)
            MyBase.New(closeReason)
        End Sub
    End Class

    Public Class LinkLabelLinkClickedEventArgs
        Inherits System.Windows.Forms.LinkLabelLinkClickedEventArgs
        Public Sub New(link As System.Windows.Forms.LinkLabel.Link, button As System.Windows.Forms.MouseButtons)
            MyBase.New(link, button)
        End Sub
    End Class

    Public Class KeyEventArgs
        Inherits System.Windows.Forms.KeyEventArgs
        Public Sub New(keyData As System.Windows.Forms.Keys)
            MyBase.New(keyData)
        End Sub
    End Class

    Public Enum AnchorStyles
        None = 0
        Top = 1
        Bottom = 2
        Left = 4
        Right = 8
    End Enum

    Public Enum DockStyle
        None = 0
        Top = 1
        Bottom = 2
        Left = 3
        Right = 4
        Fill = 5
    End Enum

    Public Enum ComboBoxStyle
        Simple = 0
        DropDown = 1
        DropDownList = 2
    End Enum

    Public Enum FormBorderStyle
        None = 0
        Sizable = 4
    End Enum

    Public Enum FlatStyle
        Flat = 0
        Standard = 2
    End Enum

    Public Enum RightToLeft
        No = 0
        Yes = 1
    End Enum

End Namespace
