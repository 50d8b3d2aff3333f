' Stand-in for the suite's EnsinoBasico.UiExtensions: the look it gives the program's grid
' columns, here the edit button's column. The grids add one value fewer than they have columns,
' so the edit icon is the value the column shows in a cell that holds none.
Imports System.Runtime.CompilerServices

Namespace EnsinoBasico

    Public Module UiExtensions

        ''' <summary>The column's cells show the edit icon.</summary>
        <Extension()>
        Public Sub SetBtConfigTemplate(coluna As Gizmox.WebGUI.Forms.DataGridViewImageColumn)
            coluna.DefaultCellStyle.NullValue = InovarAlunos.EmbeddedResources.MyResources.GetIcon(InovarAlunos.EmbeddedResources.MyResourcesIcons.Editar)
        End Sub

    End Module

End Namespace
