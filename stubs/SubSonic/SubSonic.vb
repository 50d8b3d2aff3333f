' Stand-in for SubSonic, the query builder and active-record layer that the suite's data access
' library is generated with: it writes real SQL (values as parameters) and runs it through the
' suite's SQL class on the database of the table's data access library.
Imports System.IO
Imports System.Reflection
Imports System.Xml.Serialization
Imports InovarMais.Core
Imports InovarMais.Core.Shared
Imports MySqlConnector

Namespace SubSonic

    ''' <summary>
    ''' Only Equals and In exist in this stub, unlike SubSonic's Comparison, which also has
    ''' NotEquals, Like, the greater-than and less-than comparisons and others.
    ''' </summary>
    Public Enum Comparison
        Equals
        [In]
    End Enum

    Public Class TableSchema

        Public Class Table
            Public ReadOnly Property Name As String
            Public ReadOnly Property Provider As BdItem

            Public Sub New(name As String, provider As BdItem)
                Me.Name = name
                Me.Provider = provider
            End Sub
        End Class

        Public Class TableColumn
            Public ReadOnly Property Table As Table
            Public ReadOnly Property ColumnName As String

            Public Sub New(table As Table, columnName As String)
                Me.Table = table
                Me.ColumnName = columnName
            End Sub

            Public ReadOnly Property QualifiedName As String
                Get
                    Return "[dbo].[" & Table.Name & "].[" & ColumnName & "]"
                End Get
            End Property
        End Class

    End Class

    Public Class SqlQuery
        Private ReadOnly provider As BdItem
        Private ReadOnly columns As String()
        Private table As TableSchema.Table
        Private ReadOnly joins As New List(Of String)
        Private ReadOnly conditions As New List(Of String)
        Private ReadOnly parameters As New List(Of MySqlParameter)

        Public Sub New(provider As BdItem, ParamArray columns As String())
            Me.provider = provider
            Me.columns = columns
        End Sub

        Public Function From(table As TableSchema.Table) As SqlQuery
            Me.table = table
            Return Me
        End Function

        Public Function InnerJoin(joined As TableSchema.TableColumn, onColumn As TableSchema.TableColumn) As SqlQuery
            joins.Add("INNER JOIN " & joined.Table.Name & " ON " & joined.Table.Name & "." & joined.ColumnName & " = " & onColumn.Table.Name & "." & onColumn.ColumnName)
            Return Me
        End Function

        Public Function Where(column As String) As Constraint
            Return New Constraint(Me, column)
        End Function

        Friend Function AddCondition(condition As String, ParamArray values As Object()) As SqlQuery
            Dim names As New List(Of String)
            For Each value In values
                Dim name = "@p" & parameters.Count
                parameters.Add(New MySqlParameter(name, value))
                names.Add(name)
            Next
            conditions.Add(String.Format(condition, String.Join(", ", names)))
            Return Me
        End Function

        Public Function BuildSqlStatement() As String
            Dim text = "SELECT " & If(columns.Length = 0, "*", String.Join(", ", columns)) & " FROM " & table.Name & " "
            If joins.Any Then text &= String.Join(" ", joins) & " "
            If conditions.Any Then text &= "WHERE " & String.Join(" AND ", conditions) & " "
            Return text
        End Function

        Public Function ExecuteDataSet() As DataSet
            Dim result As New DataSet
            result.Tables.Add(SQL.Q(provider, BuildSqlStatement(), parameters.ToArray()))
            Return result
        End Function

        ''' <summary>One T a row, each property filled from the column of its name.</summary>
        Public Function ExecuteTypedList(Of T As New)() As List(Of T)
            Return ExecuteDataSet().Tables(0).Rows.Cast(Of DataRow).Select(Function(r) Fill(New T, r)).ToList()
        End Function

        Public Function ExecuteAsCollection(Of TList As {New, IRecordList})() As TList
            Dim list As New TList
            list.Fill(ExecuteDataSet().Tables(0))
            Return list
        End Function

        Friend Shared Function Fill(Of T)(item As T, row As DataRow) As T
            For Each column As DataColumn In row.Table.Columns
                Dim target = item.GetType().GetProperty(column.ColumnName, BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.IgnoreCase)
                If target Is Nothing OrElse Not target.CanWrite OrElse IsDBNull(row(column)) Then Continue For
                Dim type = If(Nullable.GetUnderlyingType(target.PropertyType), target.PropertyType)
                target.SetValue(item, Convert.ChangeType(row(column), type))
            Next
            Return item
        End Function
    End Class

    Public Class Constraint
        Private ReadOnly query As SqlQuery
        Private ReadOnly column As String

        Friend Sub New(query As SqlQuery, column As String)
            Me.query = query
            Me.column = column
        End Sub

        Public Function IsNull() As SqlQuery
            Return query.AddCondition(column & " IS NULL")
        End Function

        Public Function IsEqualTo(value As Object) As SqlQuery
            Return query.AddCondition(column & " = {0}", value)
        End Function

        ''' <summary>An empty list matches no row.</summary>
        Public Function [In](values As IEnumerable) As SqlQuery
            Dim items = values.Cast(Of Object).ToArray()
            If items.Length = 0 Then Return query.AddCondition("1 = 0")
            Return query.AddCondition(column & " IN ({0})", items)
        End Function
    End Class

    ''' <summary>A record of one table, loaded by its key or by one column's value.</summary>
    Public MustInherit Class RecordBase(Of T As {RecordBase(Of T), New})

        ''' <summary>True when no row was loaded into this record.</summary>
        Public Property IsNew As Boolean = True

        Protected MustOverride ReadOnly Property Table As TableSchema.Table

        Protected MustOverride ReadOnly Property PrimaryKey As String

        Protected Sub LoadByKey(key As Object)
            LoadByParam(PrimaryKey, key)
        End Sub

        Protected Sub LoadByParam(column As String, value As Object)
            Dim rows = New SqlQuery(Table.Provider).From(Table).Where(column).IsEqualTo(value).ExecuteDataSet().Tables(0).Rows
            If rows.Count = 0 Then Exit Sub
            SqlQuery.Fill(Me, rows(0))
            IsNew = False
        End Sub

        Friend Sub Load(row As DataRow)
            SqlQuery.Fill(Me, row)
            IsNew = False
        End Sub

        Friend Function GetTable() As TableSchema.Table
            Return Table
        End Function

        Public Function NewFromXML(xml As String) As T
            Return CType(New XmlSerializer(GetType(T)).Deserialize(New StringReader(xml)), T)
        End Function
    End Class

    Public Interface IRecordList
        Sub Fill(rows As DataTable)
    End Interface

    ''' <summary>The records of one table, filtered by the Where calls before Load.</summary>
    Public Class RecordList(Of TItem As {RecordBase(Of TItem), New}, TList As {RecordList(Of TItem, TList), New})
        Inherits List(Of TItem)
        Implements IRecordList

        Private ReadOnly query As SqlQuery

        Public Sub New()
            Dim table = New TItem().GetTable()
            query = New SqlQuery(table.Provider).From(table)
        End Sub

        Public Function Where(column As String, comparison As Comparison, value As Object) As TList
            If comparison = Comparison.In Then query.Where(column).In(CType(value, IEnumerable)) Else query.Where(column).IsEqualTo(value)
            Return CType(Me, TList)
        End Function

        Public Function Load() As TList
            Fill(query.ExecuteDataSet().Tables(0))
            Return CType(Me, TList)
        End Function

        Private Sub Fill(rows As DataTable) Implements IRecordList.Fill
            Clear()
            For Each row As DataRow In rows.Rows
                Dim item As New TItem
                item.Load(row)
                Add(item)
            Next
        End Sub
    End Class

End Namespace
