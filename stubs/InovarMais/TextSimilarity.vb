' Stand-in for the suite's TextSimilarity: how alike two texts are, from 0 (nothing alike) to 1
' (equal), by Levenshtein distance (F23.StringSimilarity's normalised Levenshtein).
Namespace InovarMais.Core

    Public Class TextSimilarity

        Public Shared Function LevenshteinDistance(texto1 As String, texto2 As String) As Double
            Return New F23.StringSimilarity.NormalizedLevenshtein().Similarity(texto1, texto2)
        End Function

    End Class

End Namespace
