' Stand-in for the suite's ManageExcel: spreadsheets to and from data tables, on ClosedXML.
Imports System.IO
Imports System.Runtime.CompilerServices
Imports ClosedXML.Excel

Namespace ManageExcel

    Public Module Excel

        ''' <summary>The table as a new workbook of one sheet, its columns' names in the first row.</summary>
        <Extension()>
        Public Function ExportToNewByteArrayExcel(table As DataTable) As Byte()
            Using workbook As New XLWorkbook(), stream As New MemoryStream()
                workbook.Worksheets.Add(table, "Folha1")
                workbook.SaveAs(stream)
                Return stream.ToArray()
            End Using
        End Function

    End Module

End Namespace

Namespace ManageExcel.Extensions

    Public Module ExcelFiles

        ''' <summary>The workbook's first sheet as a table of texts, the first row giving the columns' names.</summary>
        <Extension()>
        Public Function ExportFirstSheetToDataTable(path As String) As DataTable
            Dim table As New DataTable
            Using workbook As New XLWorkbook(path)
                Dim used = workbook.Worksheet(1).RangeUsed()
                If used Is Nothing Then Return table
                For Each cell In used.FirstRow().Cells()
                    table.Columns.Add(cell.GetFormattedString())
                Next
                For Each row In used.RowsUsed().Skip(1)
                    table.Rows.Add(row.Cells(1, table.Columns.Count).Select(Function(c) CObj(c.GetFormattedString())).ToArray())
                Next
            End Using
            Return table
        End Function

    End Module

End Namespace
