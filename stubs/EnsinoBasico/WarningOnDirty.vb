' Stand-in for the suite's EnsinoBasico.WarningOnDirty, which warns that a screen holds unsaved
' changes: once told which container to watch, IsInEditMode turns True when one of its controls
' (at any depth) is changed while its warnings are on; the controls it was told to leave out do
' not count. Visual WebGUI draws the warning with the templates it is given; here they are kept.
Namespace EnsinoBasico

    Public Class WarningOnDirty

        Private ReadOnly foraDaVigilancia As New HashSet(Of System.Windows.Forms.Control)
        Private avisosLigados As Boolean = True
        Private templateDoAviso As String = ""
        Private controlosComTemplateOriginal As Boolean

        Public Property IsInEditMode As Boolean

        ''' <summary>Watches every check box, combo box and text box inside the container.</summary>
        Public Sub SetControlsToHandlerWhenDirty(container As System.Windows.Forms.Control)
            For Each ctrl As System.Windows.Forms.Control In container.Controls
                If TypeOf ctrl Is System.Windows.Forms.CheckBox Then
                    AddHandler DirectCast(ctrl, System.Windows.Forms.CheckBox).CheckedChanged, AddressOf Alterado
                ElseIf TypeOf ctrl Is System.Windows.Forms.ComboBox Then
                    AddHandler DirectCast(ctrl, System.Windows.Forms.ComboBox).SelectedIndexChanged, AddressOf Alterado
                ElseIf TypeOf ctrl Is System.Windows.Forms.TextBoxBase Then
                    AddHandler ctrl.TextChanged, AddressOf Alterado
                End If
                SetControlsToHandlerWhenDirty(ctrl)
            Next
        End Sub

        Public Sub RemoveControlToHandlerWhenDirty(control As System.Windows.Forms.Control)
            foraDaVigilancia.Add(control)
        End Sub

        Public Sub SetWarningCostumeTemplate(name As String)
            templateDoAviso = name
        End Sub

        ''' <summary>The watched controls keep their own look while the warning shows.</summary>
        Public Sub SetOriginalWarningControlTemplate()
            controlosComTemplateOriginal = True
        End Sub

        Public Sub SetWarningsToEnableTo(enable As Boolean)
            avisosLigados = enable
        End Sub

        Private Sub Alterado(sender As Object, e As EventArgs)
            If avisosLigados AndAlso Not foraDaVigilancia.Contains(DirectCast(sender, System.Windows.Forms.Control)) Then IsInEditMode = True
        End Sub

    End Class

End Namespace
