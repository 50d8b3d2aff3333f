' Stand-in for the suite's InovarAlunos.EmbeddedResources: the icons embedded in the pupils'
' module. The pictures themselves cannot be had, so each icon is a plain generated 16 x 16 bitmap
' filled with a colour derived from its number (the same number gives the same colour).
Namespace InovarAlunos.EmbeddedResources

    ''' <summary>The icons the program names: Editar, the edit icon.</summary>
    Public Enum MyResourcesIcons
        Editar = 32
    End Enum

    Public Class MyResources

        Private Const Lado As Integer = 16
        Private Shared ReadOnly icones As New Dictionary(Of Integer, Bitmap)
        Private Shared ReadOnly trinco As New Object

        Public Shared Function GetIcon(icon As MyResourcesIcons) As Bitmap
            Return GetIcon(CInt(icon))
        End Function

        ''' <summary>The icon of this number, made once and then shared.</summary>
        Public Shared Function GetIcon(id As Integer) As Bitmap
            SyncLock trinco
                Dim icone As Bitmap = Nothing
                If Not icones.TryGetValue(id, icone) Then
                    icone = Desenha(id)
                    icones(id) = icone
                End If
                Return icone
            End SyncLock
        End Function

        ''' <summary>A square of the icon's colour with a darker border.</summary>
        Private Shared Function Desenha(id As Integer) As Bitmap
            Dim cor = CorDe(id)
            Dim borda = Color.FromArgb(cor.R \ 2, cor.G \ 2, cor.B \ 2)
            Dim icone As New Bitmap(Lado, Lado)
            Using g = Graphics.FromImage(icone), pincel As New SolidBrush(cor), caneta As New Pen(borda)
                g.Clear(Color.Transparent)
                g.FillRectangle(pincel, 1, 1, Lado - 2, Lado - 2)
                g.DrawRectangle(caneta, 1, 1, Lado - 3, Lado - 3)
            End Using
            Return icone
        End Function

        ''' <summary>A saturated colour whose hue follows the number (golden-angle steps, so neighbours differ).</summary>
        Private Shared Function CorDe(id As Integer) As Color
            Dim matiz = ((CLng(id) * 137.508) Mod 360.0 + 360.0) Mod 360.0
            Dim setor = CInt(Math.Floor(matiz / 60.0)) Mod 6
            Dim f = matiz / 60.0 - Math.Floor(matiz / 60.0)
            Const v As Integer = 210, p As Integer = 60
            Dim q = CInt(v - (v - p) * f), t = CInt(p + (v - p) * f)
            Select Case setor
                Case 0 : Return Color.FromArgb(v, t, p)
                Case 1 : Return Color.FromArgb(q, v, p)
                Case 2 : Return Color.FromArgb(p, v, t)
                Case 3 : Return Color.FromArgb(p, q, v)
                Case 4 : Return Color.FromArgb(t, p, v)
                Case Else : Return Color.FromArgb(v, p, q)
            End Select
        End Function

    End Class

End Namespace
