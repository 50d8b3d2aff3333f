' Stand-in for the suite's InovarDal.DALIDENT: the records of the identification database
' (pupils, the group's schools), on the SubSonic stand-in.
Imports InovarMais.Core.Shared
Imports SubSonic

Namespace InovarDal.DALIDENT

    Public Class DB
        Public Shared Function [Select](ParamArray columns As String()) As SqlQuery
            Return New SqlQuery(BdItem.Ident, columns)
        End Function
    End Class

    Public Class Tables
        Public Const IdentAluno As String = "I_IdentAluno"
        Public Const EscolasAgrupamento As String = "D_EscolasAgrupamento"
    End Class

    Public Class IdentAluno
        Inherits RecordBase(Of IdentAluno)
        Public Shared ReadOnly Schema As New TableSchema.Table(Tables.IdentAluno, BdItem.Ident)

        Public Class Columns
            Public Const Pk_IdentAluno As String = "PK_IdentAluno"
            Public Const NumeroProcesso As String = "NumeroProcesso"
            Public Const Nome As String = "Nome"
            Public Const Nascimento As String = "Nascimento"
            Public Const NFiscal As String = "NFiscal"
            Public Const Id_TipoDocIdent As String = "Id_TipoDocIdent"
            Public Const OutroDocIdent As String = "OutroDocIdent"
        End Class

        Public Property Pk_IdentAluno As Integer
        Public Property NumeroProcesso As Integer
        Public Property Nome As String
        Public Property Nascimento As Date
        Public Property NFiscal As Integer
        Public Property Residencia As String
        Public Property Id_Codigo_Postal As Integer

        Public Sub New()
        End Sub

        Public Sub New(column As String, value As Object)
            LoadByParam(column, value)
        End Sub

        Protected Overrides ReadOnly Property Table As TableSchema.Table = Schema
        Protected Overrides ReadOnly Property PrimaryKey As String = Columns.Pk_IdentAluno
    End Class

    Public Class EscolasAgrupamento
        Inherits RecordBase(Of EscolasAgrupamento)
        Public Shared ReadOnly Schema As New TableSchema.Table(Tables.EscolasAgrupamento, BdItem.Ident)

        Public Class Columns
            Public Const Pk_EscolaAgrupamento As String = "PK_EscolaAgrupamento"
            Public Const CodigoEscolaMISI As String = "CodigoEscolaMISI"
            Public Const Activa As String = "Activa"
        End Class

        Public Property Pk_EscolaAgrupamento As Integer
        Public Property CodigoEscolaMISI As String
        Public Property NomeEscola As String
        Public Property Activa As Boolean

        Public Sub New()
        End Sub

        Public Sub New(key As Integer)
            LoadByKey(key)
        End Sub

        Protected Overrides ReadOnly Property Table As TableSchema.Table = Schema
        Protected Overrides ReadOnly Property PrimaryKey As String = Columns.Pk_EscolaAgrupamento
    End Class

    Public Class EscolasAgrupamentoCollection
        Inherits RecordList(Of EscolasAgrupamento, EscolasAgrupamentoCollection)
    End Class

End Namespace
