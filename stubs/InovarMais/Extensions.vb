' Stand-in for the suite's InovarMais.Core extensions: the helpers on text, dates, streams,
' lists, dictionaries, data tables and rows that the program calls.
Imports System.Globalization
Imports System.IO
Imports System.Runtime.CompilerServices
Imports System.Text

Namespace InovarMais.Core.Extensions

    Public Module Extensions

        ''' <summary>The text without diacritics: "Conceição" gives "Conceicao".</summary>
        <Extension()>
        Public Function StripAccents(text As String) As String
            Dim decomposed = text.Normalize(NormalizationForm.FormD)
            Dim kept = decomposed.Where(Function(c) CharUnicodeInfo.GetUnicodeCategory(c) <> UnicodeCategory.NonSpacingMark)
            Return New String(kept.ToArray()).Normalize(NormalizationForm.FormC)
        End Function

        <Extension()>
        Public Function ToSqlDate(value As Date) As String
            Return value.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
        End Function

        ''' <summary>A copy that shares nothing with the source, made through JSON.</summary>
        <Extension()>
        Public Function DeepClone(Of T)(value As T) As T
            Return ServiceStack.Text.JsonSerializer.DeserializeFromString(Of T)(ServiceStack.Text.JsonSerializer.SerializeToString(value))
        End Function

        ''' <summary>Reads the stream from where it stands to its end.</summary>
        <Extension()>
        Public Function ToByteArray(stream As Stream, bufferSize As Integer) As Byte()
            Using copy As New MemoryStream
                stream.CopyTo(copy, bufferSize)
                Return copy.ToArray()
            End Using
        End Function

        ''' <summary>The value as a whole number, or 0 when it holds none.</summary>
        Public Function CInteger(value As Object) As Integer
            Dim result As Integer
            If value Is Nothing OrElse IsDBNull(value) Then Return 0
            Integer.TryParse(value.ToString().Trim(), result)
            Return result
        End Function

    End Module

    Public Module Dates

        ''' <summary>False for a date never set.</summary>
        <Extension()>
        Public Function IsDate(value As Date) As Boolean
            Return value > Date.MinValue
        End Function

        <Extension()>
        Public Function To_ddmmyyyy_ZeroPadded(value As Date) As String
            Return value.ToString("dd-MM-yyyy", CultureInfo.InvariantCulture)
        End Function

        <Extension()>
        Public Function To_ddmmyyyyhhmmss(value As Date) As String
            Return value.ToString("dd-MM-yyyy HH:mm:ss", CultureInfo.InvariantCulture)
        End Function

        ''' <summary>The first day on or after value that falls on weekDay.</summary>
        <Extension()>
        Public Function GetNext(value As Date, weekDay As DayOfWeek) As Date
            Return value.AddDays((weekDay - value.DayOfWeek + 7) Mod 7)
        End Function

    End Module

End Namespace

Namespace InovarMais.Core.Extensions.Collections

    Public Module Dictionaries

        ''' <summary>The value under key, or ifCant when the key is missing.</summary>
        <Extension()>
        Public Function [Try](Of TKey, TValue)(dictionary As Dictionary(Of TKey, TValue), key As TKey, ifCant As TValue) As TValue
            Dim value As TValue
            Return If(key IsNot Nothing AndAlso dictionary.TryGetValue(key, value), value, ifCant)
        End Function

    End Module

End Namespace

Namespace InovarMais.Core.Extensions.Data

    Public Module DataRows

        ''' <summary>The cell as text; "" for a missing column or a null cell.</summary>
        <Extension()>
        Public Function [Try](row As DataRow, column As String) As String
            Return [Try](row, column, "")
        End Function

        ''' <summary>The cell converted to T; ifCant for a missing row or column, a null cell or a value that does not convert.</summary>
        <Extension()>
        Public Function [Try](Of T)(row As DataRow, column As String, ifCant As T) As T
            If row Is Nothing OrElse Not row.Table.Columns.Contains(column) OrElse IsDBNull(row(column)) Then Return ifCant
            Try
                Return CTypeDynamic(Of T)(row(column))
            Catch ex As Exception When TypeOf ex Is InvalidCastException OrElse TypeOf ex Is FormatException OrElse TypeOf ex Is OverflowException
                Return ifCant
            End Try
        End Function

        ''' <summary>The distinct non-null values of a column of ids in these rows.</summary>
        <Extension()>
        Public Function Distinct(rows As IEnumerable(Of DataRow), column As String) As List(Of Integer)
            Return rows.Where(Function(r) Not IsDBNull(r(column))).Select(Function(r) CInt(r(column))).Distinct().ToList()
        End Function

    End Module

    Public Module DataTables

        <Extension()>
        Public Function Distinct(table As DataTable, column As String) As List(Of Integer)
            Return table.Rows.Cast(Of DataRow).Distinct(column)
        End Function

        ''' <summary>The first row's first cell, or ifCant when there is no row or it is null.</summary>
        <Extension()>
        Public Function FirstCell(Of T)(table As DataTable, ifCant As T) As T
            If table.Rows.Count = 0 Then Return ifCant
            Return table.Rows(0).Try(table.Columns(0).ColumnName, ifCant)
        End Function

        <Extension()>
        Public Function ColumnNames(table As DataTable) As List(Of String)
            Return table.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName).ToList()
        End Function

    End Module

End Namespace
