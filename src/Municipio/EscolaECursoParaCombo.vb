' Holds a school name and a course name as two plain strings.
Namespace Municipio
Public Class EscolaECursoParaCombo

    Public Property Escola As String
    Public Property Curso As String

End Class
End Namespace
