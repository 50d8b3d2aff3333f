' Stand-in for the suite's InovarDal.DALMISI: the records of the ministry's reference database
' (public and private schools, school groups, municipalities, postal codes), on the SubSonic
' stand-in.
Imports InovarMais.Core.Shared
Imports SubSonic

Namespace InovarDal.DALMISI

    Public Class DB
        Public Shared Function [Select](ParamArray columns As String()) As SqlQuery
            Return New SqlQuery(BdItem.Misi, columns)
        End Function
    End Class

    Public Class Escolas_Misi
        Inherits RecordBase(Of Escolas_Misi)
        Public Shared ReadOnly Schema As New TableSchema.Table("Escolas_MISI", BdItem.Misi)

        Public Class Columns
            Public Const Cod_Escola As String = "Cod_Escola"
            Public Const Nome As String = "Nome"
            Public Const Agrup_Id As String = "Agrup_Id"
        End Class

        Public Property Cod_Escola As Integer
        Public Property Nome As String
        ''' <summary>0 for a school outside any group.</summary>
        Public Property Agrup_Id As Integer

        Public ReadOnly Property Agrup_IdHasValue As Boolean
            Get
                Return Agrup_Id <> 0
            End Get
        End Property

        Public Sub New()
        End Sub

        Public Sub New(column As String, value As Object)
            LoadByParam(column, value)
        End Sub

        Protected Overrides ReadOnly Property Table As TableSchema.Table = Schema
        Protected Overrides ReadOnly Property PrimaryKey As String = Columns.Cod_Escola
    End Class

    Public Class Escolas_MisiCollection
        Inherits RecordList(Of Escolas_Misi, Escolas_MisiCollection)
    End Class

    Public Class EscolasPrivado_Misi
        Inherits RecordBase(Of EscolasPrivado_Misi)
        Public Shared ReadOnly Schema As New TableSchema.Table("EscolasPrivado_MISI", BdItem.Misi)

        Public Class Columns
            Public Const Codigo As String = "Codigo"
            Public Const Designacao As String = "Designacao"
        End Class

        Public Property Codigo As String
        Public Property Designacao As String

        Protected Overrides ReadOnly Property Table As TableSchema.Table = Schema
        Protected Overrides ReadOnly Property PrimaryKey As String = Columns.Codigo
    End Class

    Public Class EscolasPrivado_MisiCollection
        Inherits RecordList(Of EscolasPrivado_Misi, EscolasPrivado_MisiCollection)
    End Class

    Public Class Agrupamentos_Misi
        Inherits RecordBase(Of Agrupamentos_Misi)
        Public Shared ReadOnly Schema As New TableSchema.Table("Agrupamentos_MISI", BdItem.Misi)

        Public Class Columns
            Public Const Cod_Agrupamento As String = "Cod_Agrupamento"
            Public Const Nome_Agrupamento As String = "Nome_Agrupamento"
        End Class

        Public Property Pk_AgrupamentoMISI As Integer
        Public Property Cod_Agrupamento As Integer
        Public Property Nome_Agrupamento As String

        Protected Overrides ReadOnly Property Table As TableSchema.Table = Schema
        Protected Overrides ReadOnly Property PrimaryKey As String = "Pk_AgrupamentoMISI"
    End Class

    Public Class Agrupamentos_MisiCollection
        Inherits RecordList(Of Agrupamentos_Misi, Agrupamentos_MisiCollection)
    End Class

    Public Class Concelhos_Misi
        Inherits RecordBase(Of Concelhos_Misi)
        Public Shared ReadOnly Schema As New TableSchema.Table("Concelhos_MISI", BdItem.Misi)

        Public Class Columns
            Public Const CodConc As String = "CodConc"
            Public Const Concelho As String = "Concelho"
        End Class

        Public Property CodConc As String
        Public Property Concelho As String = ""

        Public Sub New()
        End Sub

        Public Sub New(column As String, value As Object)
            LoadByParam(column, value)
        End Sub

        Protected Overrides ReadOnly Property Table As TableSchema.Table = Schema
        Protected Overrides ReadOnly Property PrimaryKey As String = Columns.CodConc
    End Class

    Public Class T_Codigos_Postai
        Inherits RecordBase(Of T_Codigos_Postai)
        Public Shared ReadOnly Schema As New TableSchema.Table("T_Codigos_Postais", BdItem.Misi)

        Public Property Id As Integer
        Public Property Codigo As String
        Public Property CP3 As String
        Public Property Localidade As String

        Public Sub New()
        End Sub

        Public Sub New(key As Integer)
            LoadByKey(key)
        End Sub

        Protected Overrides ReadOnly Property Table As TableSchema.Table = Schema
        Protected Overrides ReadOnly Property PrimaryKey As String = "Id"
    End Class

End Namespace
