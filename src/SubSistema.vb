Imports InovarMais.Core
Imports InovarMais.Core.Shared

''' <summary>
''' The education subsystems that the school group runs beside basic and secondary education.
''' </summary>
Public Class SubSistema

    Private Shared temProfissionalLido As Boolean?

    ''' <summary>Whether the group has vocational courses (curricular offers); usarCache reuses the last answer.</summary>
    Public Shared Function TemProfissional(usarCache As Boolean) As Boolean
        If Not (usarCache AndAlso temProfissionalLido.HasValue) Then
            temProfissionalLido = SQL.Q(BdItem.Profissional, "select 1 from M_OfertaCurricular limit 1").Rows.Count > 0
        End If
        Return temProfissionalLido.Value
    End Function

End Class
