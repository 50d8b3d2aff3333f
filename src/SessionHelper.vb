''' <summary>
''' Stores values in Shared properties, so all callers share one copy; unset values stay 0, False or
''' Nothing.
''' </summary>
Public Class SessionHelper
    Public Shared Property IdEscola As Integer
    Public Shared Property CodigoMunicipio As Integer
    Public Shared Property AnoLetivo As Integer
    Public Shared Property CodigoAgrupamento As Integer
    Public Shared Property Inovar As Boolean
    Public Shared Property Username As String
End Class
