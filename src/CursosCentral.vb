''' <summary>
''' Plain data holder with an integer Id, two course-name strings, an assigned integer code and a
''' professional-course flag.
''' </summary>
Public Class CursosCentral

    Public Property Id As Integer


    Public Property NomeCursoPortal As String


    Public Property NomeCursoAtribuido As String


    Public Property CodigoAtribuido As Integer
    Public Property CursoProfissional As Boolean


End Class
