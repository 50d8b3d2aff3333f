Imports InovarDal

''' <summary>
''' Data of the school group that the screens read and that does not change while they are open.
''' </summary>
Public Class NegocioEstatico

    ''' <summary>The group's schools, only the active ones when apenasActivas.</summary>
    Public Shared Function GetEscolas(apenasActivas As Boolean) As List(Of DALIDENT.EscolasAgrupamento)
        Dim escolas As New DALIDENT.EscolasAgrupamentoCollection()
        If apenasActivas Then escolas.Where(DALIDENT.EscolasAgrupamento.Columns.Activa, SubSonic.Comparison.Equals, True)
        Return escolas.Load().ToList()
    End Function

    ''' <summary>The name of the session's municipality, whose code the table keeps in four digits.</summary>
    Public Shared Function GetNomeMunicipio() As String
        Return New DALMISI.Concelhos_Misi(DALMISI.Concelhos_Misi.Columns.CodConc, SessionHelper.CodigoMunicipio.ToString("0000")).Concelho
    End Function

End Class
