' Stand-in for the suite's InovarDal.DALENSINOBASICO: the records of the basic and secondary
' education database (enrolments, classes, their evaluations, courses), on the SubSonic stand-in.
Imports InovarMais.Core.Shared
Imports SubSonic

Namespace InovarDal.DALENSINOBASICO

    Public Class DB
        Public Shared Function [Select](ParamArray columns As String()) As SqlQuery
            Return New SqlQuery(BdItem.Basico, columns)
        End Function
    End Class

    Public Class Tables
        Public Const Matricula As String = "M_Matricula"
        Public Const Turma As String = "M_Turma"
        Public Const AvaliacaoMatriculaTurma As String = "M_AvaliacaoMatriculaTurma"
    End Class

    Public Class Matricula
        Inherits RecordBase(Of Matricula)
        Public Shared ReadOnly Schema As New TableSchema.Table(Tables.Matricula, BdItem.Basico)
        Public Shared ReadOnly Fk_TurmaColumn As New TableSchema.TableColumn(Schema, Columns.Fk_Turma)

        Public Class Columns
            Public Const Pk_Matricula As String = "PK_Matricula"
            Public Const Fk_Aluno As String = "FK_Aluno"
            Public Const Fk_Turma As String = "FK_Turma"
            Public Const Fk_Nivel As String = "FK_Nivel"
            Public Const Fk_SituacaoDaMatricula As String = "FK_SituacaoDaMatricula"
            Public Const EscalaoAbonoFamilia As String = "EscalaoAbonoFamilia"
            Public Const EscalaoAse As String = "EscalaoAse"
            Public Const TransitaExtenso As String = "TransitaExtenso"
            Public Const ReduzTurma As String = "ReduzTurma"
            Public Const Cei As String = "Cei"
            Public Const DataMatricula As String = "DataMatricula"
        End Class

        Public Property Pk_Matricula As Integer
        Public Property Fk_EncarregadoEducacao As Integer

        Public Sub New()
        End Sub

        Public Sub New(key As Integer)
            LoadByKey(key)
        End Sub

        Protected Overrides ReadOnly Property Table As TableSchema.Table = Schema
        Protected Overrides ReadOnly Property PrimaryKey As String = Columns.Pk_Matricula
    End Class

    Public Class Turma
        Inherits RecordBase(Of Turma)
        Public Shared ReadOnly Schema As New TableSchema.Table(Tables.Turma, BdItem.Basico)
        Public Shared ReadOnly Pk_TurmaColumn As New TableSchema.TableColumn(Schema, Columns.Pk_Turma)

        Public Class Columns
            Public Const Pk_Turma As String = "PK_Turma"
            Public Const Fk_Escola As String = "FK_Escola"
            Public Const Fk_Ano As String = "FK_Ano"
            Public Const AnoLectivo As String = "AnoLectivo"
            Public Const Designacao As String = "Designacao"
        End Class

        Protected Overrides ReadOnly Property Table As TableSchema.Table = Schema
        Protected Overrides ReadOnly Property PrimaryKey As String = Columns.Pk_Turma
    End Class

    Public Class AvaliacaoMatriculaTurma
        Inherits RecordBase(Of AvaliacaoMatriculaTurma)
        Public Shared ReadOnly Schema As New TableSchema.Table(Tables.AvaliacaoMatriculaTurma, BdItem.Basico)
        Public Shared ReadOnly Fk_TurmaColumn As New TableSchema.TableColumn(Schema, "FK_Turma")

        Public Class Columns
            Public Const Fk_Matricula As String = "FK_Matricula"
            Public Const Fk_AvaliacaoMatricula As String = "FK_AvaliacaoMatricula"
        End Class

        Protected Overrides ReadOnly Property Table As TableSchema.Table = Schema
        Protected Overrides ReadOnly Property PrimaryKey As String = "PK_AvaliacaoMatriculaTurma"
    End Class

    Public Class Curso
        Inherits RecordBase(Of Curso)
        Public Shared ReadOnly Schema As New TableSchema.Table("M_Curso", BdItem.Basico)

        Public Property Pk_Curso As Integer
        Public Property Codigo_Interno As Integer

        Public Sub New()
        End Sub

        Public Sub New(key As Integer)
            LoadByKey(key)
        End Sub

        Protected Overrides ReadOnly Property Table As TableSchema.Table = Schema
        Protected Overrides ReadOnly Property PrimaryKey As String = "PK_Curso"
    End Class

End Namespace
