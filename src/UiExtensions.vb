' Extension methods that shorten repeated work on Gizmox WebGUI grids, combos, list views, tab
' controls and panels, on ADO.NET DataTables, and on generic collections, strings and dates. Most
' are one-call helpers that stand alone, but some build on each other. The Key/Value tables made
' by ToDataTable from a dictionary and by SetStructure match the default members of SetDataSource.
' IsBetween, TryMid and HasRows are reused as guards by grid and text helpers. Many DataTable
' helpers end with AcceptChanges, so the tables they touch carry no pending row changes, and the
' timed UI effects run on a separate thread that sleeps and then restores the control.
Imports System.Runtime.CompilerServices
Imports Gizmox.WebGUI.Forms
Imports Gizmox.WebGUI.Common
Imports System.Reflection
Imports System.Web.Caching
Imports SubSonic
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D
Imports System.Drawing
Imports System.Threading
Imports ServiceStack.Text


Public Module UiExtensions


    ''' <summary>
    ''' Writes checked into the colSelect cell of every row, and skips read-only rows when
    ''' ignoreReadonlyRows is set. The cell is addressed by the column's Index, so the column must
    ''' belong to grid. A Nothing for either argument raises ArgumentException before the grid is
    ''' touched.
    ''' </summary>
    <Extension()> _
    Public Sub CheckUncheckAll(ByVal grid As DataGridView, _
                                    ByVal colSelect As DataGridViewColumn, _
                                    ByVal checked As Boolean, _
                                    ByVal ignoreReadonlyRows As Boolean)


        If grid Is Nothing Then Throw New ArgumentException("Source must have a value")
        If colSelect Is Nothing Then Throw New ArgumentException("Column to select must have a value")

        grid.Visible = False
        For Each r As DataGridViewRow In grid.Rows

            If ignoreReadonlyRows AndAlso r.ReadOnly Then Continue For
            r.Cells(colSelect.Index).Value = checked
        Next
        grid.Visible = True

    End Sub

    ''' <summary>
    ''' Commits any edit in progress and drops the selection before removing every row, so no
    ''' pending edit or selected cell refers to a removed row. Update runs both before and after the
    ''' clear.
    ''' </summary>
    <Extension()> _
    Public Sub Clear(ByVal grid As DataGridView)

        grid.Update()
        grid.EndEdit()
        grid.ClearSelection()
        grid.Rows.Clear()
        grid.Update()
    End Sub

    <Extension()> _
     Public Sub ClearRows(ByRef lv As ListView)
        lv.Items.Clear()
        lv.Update()
    End Sub

    ''' <summary>
    ''' Shallow copy: the new list holds the same element references. A change made inside a
    ''' reference-type element shows through both lists, while adding or removing items affects only
    ''' one of them.
    ''' </summary>
    <Extension()> _
    Public Function Clone(Of T)(ByVal list As List(Of T)) As List(Of T)
        Return New List(Of T)(list.ToArray)
    End Function

    ''' <summary>
    ''' Shallow copy into a dictionary built with the default comparer. A source that used a custom
    ''' comparer, for example case-insensitive keys, yields a copy that compares keys the default
    ''' way.
    ''' </summary>
    <Extension()> _
    Public Function Clone(Of TKey, TValue)(ByVal dic As Dictionary(Of TKey, TValue)) As Dictionary(Of TKey, TValue)
        Dim dics As New Dictionary(Of TKey, TValue)
        For Each kv As KeyValuePair(Of TKey, TValue) In dic
            dics(kv.Key) = kv.Value
        Next
        Return dics
    End Function

    ''' <summary>
    ''' Destino is an index in the collection after the row has been removed. Example: with rows
    ''' A,B,C,D, a move from 0 to 2 first leaves B,C,D and then inserts A at 2, giving B,C,A,D.
    ''' </summary>
    <Extension()> _
    Public Sub MoveRow(ByVal DGV As DataGridView, ByVal Origem As Integer, ByVal Destino As Integer)

        ' Clearing the current cell first means the grid does not hold a current cell inside the
        ' row that is about to be removed.
        DGV.CurrentCell = Nothing
        Dim Lin As DataGridViewRow = DGV.Rows(Origem)
        DGV.Rows.RemoveAt(Origem)
        DGV.Rows.Insert(Destino, Lin)

    End Sub

    ''' <summary>
    ''' After the move, the first cell of the moved row becomes current and its row is selected, so
    ''' Destino must be a valid row index once the move is done.
    ''' </summary>
    <Extension()>
    Public Sub MoveRowAndSelect(ByVal DGV As DataGridView, ByVal Origem As Integer, ByVal Destino As Integer)

        MoveRow(DGV, Origem, Destino)
        DGV.CurrentCell = DGV.Rows(Destino).Cells(0)
        DGV.CurrentRow.Selected = True

    End Sub

    ''' <summary>
    ''' After moving and selecting, the grid is put back on its first page.
    ''' </summary>
    <Extension()>
    Public Sub MoveRowAndSelectWithPagging(ByVal DGV As DataGridView, ByVal Origem As Integer, ByVal Destino As Integer)

        MoveRowAndSelect(DGV, Origem, Destino)
        DGV.CurrentPage = 1

    End Sub

    ''' <summary>
    ''' Fills the new row's columns by position from values. Columns beyond values keep their
    ''' defaults, and more values than columns throws. The row is inserted at Destino, and
    ''' AcceptChanges on the whole table leaves this row and every other pending change in DT marked
    ''' Unchanged.
    ''' </summary>
    <Extension()>
    Public Sub InsertInNewRowAtPosition(ByRef DT As DataTable, ByVal Destino As Integer, ByVal ParamArray values As Object())

        Dim ROW As DataRow = DT.NewRow
        For count = 0 To values.Length - 1
            ROW(count) = values(count)
        Next
        DT.Rows.InsertAt(ROW, Destino)
        DT.AcceptChanges()

    End Sub

    ''' <summary>
    ''' With AllowUserToAddRows, the final entry in Rows is the new-row placeholder, so the index
    ''' steps back once more: 5 entries including the placeholder give index 3.
    ''' </summary>
    <Extension()> _
   Public Function LastRow(ByVal grid As DataGridView) As DataGridViewRow
        Dim index As Integer = grid.Rows.Count - 1
        If grid.AllowUserToAddRows Then index -= 1
        Return grid.Rows(index)
    End Function

    ''' <summary>
    ''' Delegates to the shared utility service, where the casing rules live.
    ''' </summary>
    <Extension()> _
    Public Function ToProperCase(ByVal text As String) As String
        Return InovarServices.GLOBAL_.UtilService.ToProperCase(text)
    End Function

    ''' <summary>
    ''' Works out how many rows fit on one page by adding row heights until they reach the grid
    ''' height minus the header and a fixed 26 px. It then turns on internal paging with that count.
    ''' Example: height 200 with a 24 px header leaves 150 px. With 22 px rows the totals 22 through
    ''' 132 raise max from 1 to 7, and the seventh row (154) ends the loop, so ItemsPerPage is 7. A
    ''' grid with fewer rows than fit gets its row count plus one.
    ''' </summary>
    <Extension()> _
    Public Sub SetAutoItensPerPage(ByVal grid As DataGridView)

        Dim count As Integer = 0
        Dim max As Integer = 1
        Dim pHeight As Integer = grid.Height - grid.ColumnHeadersHeight - 26
        For Each Row As DataGridViewRow In grid.Rows
            count += Row.Height
            If count >= pHeight Then Exit For
            max += 1
        Next
        grid.UseInternalPaging = True
        grid.ItemsPerPage = max

    End Sub

    ''' <summary>
    ''' Tears down every descendant of control recursively. Tab controls are disarmed first,
    ''' children are disposed deepest first, and then the control's collection is emptied. An error
    ''' while disposing one child is swallowed so the other children are still processed. An error
    ''' anywhere else ends the method quietly.
    ''' </summary>
    <Extension()> _
    Public Sub DisposeChildren(ByVal control As Control)

        Try

            ' The loop runs over a copied list, so changes made to control.Controls while children
            ' are disposed do not disturb the enumeration.
            Dim controls As List(Of Gizmox.WebGUI.Forms.Control) = control.Controls.Cast(Of Control).ToList
            For Each Childcontrol In controls
                Dim tabControl = TryCast(Childcontrol, TabControl)
                ' Handlers are removed before the selection is reset to -1, so the reset does not
                ' run SelectedIndexChanged code during teardown.
                If tabControl IsNot Nothing Then
                    RemoveSelectedIndexChangedEventHandlers(tabControl)
                    tabControl.SelectedIndex = -1
                End If

                ' Descendants are disposed before their parent.
                If Childcontrol.HasChildren Then DisposeChildren(Childcontrol)

                Try
                    Childcontrol.UnregisterClientAction()
                    Childcontrol.Dispose()
                    Childcontrol = Nothing
                Catch ex As Exception
                End Try
            Next
            control.Controls.Clear()
            control.Update()

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Detaches all SelectedIndexChanged handlers from the tab control through the reflection
    ''' helper below.
    ''' </summary>
    <Extension()> _
    Public Sub RemoveSelectedIndexChangedEventHandlers(ByVal tab As Gizmox.WebGUI.Forms.TabControl)
        RemoveEventHandlers(tab, "SelectedIndexChanged")
    End Sub

    ''' <summary>
    ''' Detaches every handler of the named event through reflection. It needs a method named
    ''' get_&lt;eventName&gt;Handler that returns the event's EventHandler delegate; the lookup
    ''' matches public or non-public, static or instance members and ignores case. Each delegate in
    ''' that delegate's invocation list is then passed to the event's remover. If any piece is
    ''' missing, the method returns without doing anything: no getter, a delegate that is Nothing or
    ''' not an EventHandler, or no event of that name.
    ''' </summary>
    <Extension()> _
    Public Sub RemoveEventHandlers(ByVal obj As Object, eventName As String)

        If obj Is Nothing Then Exit Sub

        ' For eventName "SelectedIndexChanged" the lookup is for get_SelectedIndexChangedHandler.
        Dim handlerPropertyName As String = String.Format("get_{0}Handler", eventName)
        Dim bindingFlags As BindingFlags = BindingFlags.IgnoreCase Or BindingFlags.Instance Or BindingFlags.Static Or BindingFlags.NonPublic Or BindingFlags.Public

        Dim objectType As Type = obj.GetType()
        Dim propertyInfo As MethodInfo = objectType.GetMethod(handlerPropertyName, bindingFlags)

        If propertyInfo Is Nothing Then
            Exit Sub
        End If

        ' The getter takes no parameters, hence the empty argument array. A delegate of another
        ' delegate type makes TryCast give Nothing.
        Dim eventDelegate As EventHandler = TryCast(propertyInfo.Invoke(obj, New Object(-1) {}), EventHandler)

        If eventDelegate Is Nothing Then
            Exit Sub
        End If

        Dim handlerDelegates As System.Delegate() = eventDelegate.GetInvocationList()

        If handlerDelegates Is Nothing Then
            Exit Sub
        End If

        Dim eventInfo As EventInfo = objectType.GetEvent(eventName, bindingFlags)

        If eventInfo Is Nothing Then
            Exit Sub
        End If

        ' GetInvocationList returned its own array, so removing handlers one by one does not
        ' disturb this loop.
        For Each handlerDelegate As System.Delegate In handlerDelegates
            eventInfo.RemoveEventHandler(obj, handlerDelegate)
        Next
    End Sub

    ''' <summary>
    ''' Returns a new table holding copies of the rows that match selection, a DataTable.Select
    ''' filter expression. Only column names and types are carried over, not keys, constraints or
    ''' expressions. The final AcceptChanges leaves every copied row Unchanged.
    ''' </summary>
    <Extension()> _
    Public Function SelectToDT(ByVal datatable As DataTable, ByVal selection As String) As DataTable
        Dim nDataTable As New DataTable
        For Each dc As DataColumn In datatable.Columns
            nDataTable.Columns.Add(dc.ColumnName, dc.DataType)
        Next
        nDataTable.AcceptChanges()
        For Each dr As DataRow In datatable.Select(selection)
            nDataTable.ImportRow(dr)
        Next
        nDataTable.AcceptChanges()
        Return nDataTable
    End Function


    ''' <summary>
    ''' Returns ifCant when source is Nothing or empty. Without this check, Max throws on an empty
    ''' sequence of a non-nullable element type. Count enumerates the sequence once before Max
    ''' enumerates it again.
    ''' </summary>
    <Extension()> _
    Public Function GetMax(Of T)(ByVal source As IEnumerable(Of T), ByVal ifCant As T) As T
        If source Is Nothing Then Return ifCant
        If source.Count = 0 Then Return ifCant
        Return source.Max
    End Function

    ''' <summary>
    ''' Mirror of GetMax using Min, with ifCant for a Nothing or empty sequence.
    ''' </summary>
    <Extension()> _
    Public Function GetMin(Of T)(ByVal source As IEnumerable(Of T), ByVal ifCant As T) As T
        If source Is Nothing Then Return ifCant
        If source.Count = 0 Then Return ifCant
        Return source.Min
    End Function


    ''' <summary>
    ''' SortCompare handler that orders two cells by number, so 9 sorts before 10 rather than after
    ''' it as text would. Its signature matches the event, so it can be attached with AddHandler. If
    ''' either value does not parse as Int32, the method returns without setting SortResult or
    ''' Handled.
    ''' </summary>
    <Extension()> _
    Public Sub SortCompareInt(ByVal sender As Object, ByVal e As DataGridViewSortCompareEventArgs)

        Dim _int1 As Integer       'int for first item
        Dim _int2 As Integer       'int for second item

        'Get whether or not the first item is an int

        If Int32.TryParse(e.CellValue1.ToString, _int1) = False Then Exit Sub

        'Get whether or not the second item is an int
        If Int32.TryParse(e.CellValue2.ToString, _int2) = False Then
            Exit Sub
        End If

        'Sort the values according to the desired sort order
        'in this column.
        If _int1 = _int2 Then
            e.SortResult = 0
        End If
        If _int1 > _int2 Then
            e.SortResult = 1
        End If
        If _int1 < _int2 Then
            e.SortResult = -1
        End If

        'Indicate that the SortCompare event has been handled.
        e.Handled = True

    End Sub

    ''' <summary>
    ''' Date counterpart. Both cell texts are parsed with the current culture, and DateTime.Compare
    ''' supplies a negative, zero or positive result. If either value fails to parse, neither
    ''' SortResult nor Handled is set.
    ''' </summary>
    <Extension()> _
    Public Sub SortCompareDate(ByVal sender As Object, ByVal e As DataGridViewSortCompareEventArgs)

        Dim datetime1 As DateTime       'date for first item
        Dim datetime2 As DateTime       'date for second item

        'Get whether or not the first item is a date

        If DateTime.TryParse(e.CellValue1.ToString, datetime1) = False Then Exit Sub

        'Get whether or not the second item is a date
        If DateTime.TryParse(e.CellValue2.ToString, datetime2) = False Then Exit Sub

        e.SortResult = DateTime.Compare(datetime1, datetime2)
        'Indicate that the SortCompare event has been handled.
        e.Handled = True

    End Sub


    ''' <summary>
    ''' Each array in values becomes one new row, with its items matched to columns by position.
    ''' </summary>
    <Extension()> _
    Public Sub AddRange(ByVal rows As DataRowCollection, ByVal values As List(Of Object()))
        For Each r As Object() In values
            rows.Add(r)
        Next
    End Sub

    ''' <summary>
    ''' Forwards to the Dictionary overload. Because of CType, the argument must really be a
    ''' Dictionary(Of TKey, TValue); any other IDictionary implementation raises
    ''' InvalidCastException.
    ''' </summary>
    <Extension()> _
    Public Function ToDataTable(Of TKey, TValue)(ByVal dict As IDictionary(Of TKey, TValue)) As DataTable
        Return ToDataTable(CType(dict, Dictionary(Of TKey, TValue)))
    End Function

    ''' <summary>
    ''' Builds a two-column Key/Value table with one row per entry, in the dictionary's enumeration
    ''' order. The column names match the defaults of SetDataSource, so the result can be bound
    ''' straight to a combo. AcceptChanges leaves the rows Unchanged.
    ''' </summary>
    <Extension()> _
    Public Function ToDataTable(Of TKey, TValue)(ByVal dict As Dictionary(Of TKey, TValue)) As DataTable
        Dim dt As New DataTable
        dt.Columns.Add("Key", GetType(TKey))
        dt.Columns.Add("Value", GetType(TValue))
        dt.AcceptChanges()
        For Each item As KeyValuePair(Of TKey, TValue) In dict
            dt.Rows.Add(New Object() {item.Key, item.Value})
        Next
        dt.AcceptChanges()
        Return dt
    End Function

    ''' <summary>
    ''' Lets an Integer/String dictionary reach the generic overload without spelling out type
    ''' arguments.
    ''' </summary>
    <Extension()> _
    Public Function ToDataTable(ByVal dict As Dictionary(Of Integer, String)) As DataTable
        Return UiExtensions.ToDataTable(Of Integer, String)(dict)
    End Function

    ''' <summary>
    ''' Removes each listed row from the collection, in array order.
    ''' </summary>
    <Extension()> _
    Public Sub RemoveRange(ByRef rows As DataRowCollection, ByVal toremove() As DataRow)
        For count = 0 To toremove.Count - 1
            rows.Remove(toremove(count))
        Next
    End Sub

    ''' <summary>
    ''' Copies array into an ArrayList, removes the first element equal to value (compared with
    ''' Equals), and returns the rest as a T() whose element type is value's runtime type. Example:
    ''' {1,2,2,3} without 2 gives {1,2,3}. value must not be Nothing, because its GetType supplies
    ''' that element type.
    ''' </summary>
    <Extension()> _
    Public Function Remove(Of T)(ByVal array As Array, ByVal value As T) As T()

        Dim list As New ArrayList(array)
        list.Remove(value)
        Return CType(list.ToArray(value.GetType), T())

    End Function

    ''' <summary>
    ''' Removes one occurrence per entry in value, and each pass works on the previous result:
    ''' {1,2,2,3} with {2,3} gives {1,2}. The caller's variable is then replaced with the final
    ''' array.
    ''' </summary>
    <Extension()> _
    Public Sub RemoveAll(Of T)(ByRef array As Array, ByVal value() As T)
        Dim p As Array = array
        For Each v As T In value
            p = Remove(Of T)(p, v)
        Next
        array = p
    End Sub

    ''' <summary>
    ''' Collects every element that matches predicate before removing anything. Each match,
    ''' duplicates included, is therefore removed once: {1,2,2,3} with x = 2 gives {1,3}.
    ''' </summary>
    <Extension()> _
    Public Sub RemoveAll(Of T)(ByRef array() As T, ByVal predicate As Func(Of T, Boolean))
        Dim p As Array = array
        RemoveAll(Of T)(p, array.Where(predicate).ToArray)
        array = p
    End Sub

    ''' <summary>
    ''' Sorts through a DataView over dt, so the table's own row order is left unchanged. column
    ''' goes straight into the sort expression.
    ''' </summary>
    <Extension()> _
    Public Function Sort(ByVal dt As DataTable, ByVal column As String, Optional orderByAsc As Boolean = True) As DataView
        Dim dvw As DataView = New DataView(dt)
        dvw.Sort = column & If(orderByAsc, " ASC", " DESC")
        Return dvw
    End Function

    ''' <summary>
    ''' Replaces the caller's reference with a new sorted copy built by ToTable. The original table
    ''' object stays as it was.
    ''' </summary>
    <Extension()> _
    Public Sub OrderBy(ByRef dt As DataTable, ByVal column As String, asc As Boolean)
        dt = Sort(dt, column, asc).ToTable
        dt.AcceptChanges()
    End Sub

    ''' <summary>
    ''' Collects each row's Tag in row order. The implicit conversion to T throws when a tag cannot
    ''' be converted to it.
    ''' </summary>
    <Extension()> _
    Public Function GetTags(Of T)(ByVal rows As DataGridViewRowCollection) As List(Of T)
        Dim tags As New List(Of T)
        For Each row As DataGridViewRow In rows
            tags.Add(row.Tag)
        Next
        Return tags
    End Function

    ''' <summary>
    ''' Adds one entry per selected cell, not per row: three selected cells in the same row add that
    ''' row's tag three times.
    ''' </summary>
    <Extension()> _
    Public Function GetTags(Of T)(ByVal cells As DataGridViewSelectedCellCollection) As List(Of T)
        Dim tags As New List(Of T)
        For Each c As DataGridViewCell In cells
            Dim row As DataGridViewRow = c.OwningRow
            tags.Add(row.Tag)
        Next
        Return tags
    End Function

    ''' <summary>
    ''' True when val equals any of values under default equality.
    ''' </summary>
    <Extension()> _
    Public Function IsIn(Of T)(ByVal val As T, ByVal ParamArray values As T()) As Boolean
        Return values.Contains(val)
    End Function

    ''' <summary>
    ''' True when the list and values share at least one element.
    ''' </summary>
    <Extension()> _
    Public Function IsIn(Of T)(ByVal val As List(Of T), ByVal ParamArray values As T()) As Boolean
        Return val.Intersect(values).Count > 0
    End Function

    ''' <summary>
    ''' Inclusive at both ends: 5 is between 1 and 5, while 6 and 0 are not. The Double, Long and
    ''' DateTime overloads below follow the same rule.
    ''' </summary>
    <Extension()> _
    Public Function IsBetween(ByVal value As Integer, ByVal min As Integer, ByVal max As Integer) As Boolean
        Return If(value < min OrElse value > max, False, True)
    End Function

    <Extension()> _
    Public Function IsBetween(ByVal value As Double, ByVal min As Double, ByVal max As Double) As Boolean
        Return If(value >= min AndAlso value <= max, True, False)
    End Function

    <Extension()> _
    Public Function IsBetween(ByVal value As Long, ByVal min As Long, ByVal max As Long) As Boolean
        Return If(value < min OrElse value > max, False, True)
    End Function

    <Extension()> _
    Public Function IsBetween(ByVal value As DateTime, ByVal min As DateTime, ByVal max As DateTime) As Boolean
        Return If(value < min OrElse value > max, False, True)
    End Function

    ''' <summary>
    ''' True when any of values occurs in list. A Nothing on either side yields False instead of an
    ''' exception.
    ''' </summary>
    <Extension()> _
    Public Function Contains(Of T)(ByVal list As IEnumerable(Of T), ByVal ParamArray values As T()) As Boolean
        If IsNothing(list) OrElse IsNothing(values) Then Return False
        Return list.Intersect(values).Count > 0
    End Function

    ''' <summary>
    ''' Any stops at the first shared element instead of counting them all.
    ''' </summary>
    <Extension()> _
    Public Function ContainsAny(Of T)(ByVal list As IEnumerable(Of T), ByVal values As IEnumerable(Of T)) As Boolean
        If IsNothing(list) OrElse IsNothing(values) Then Return False
        Return list.Intersect(values).Any
    End Function

    ''' <summary>
    ''' Intersect yields distinct elements, and their count is compared with the raw count of
    ''' values. For list {1,2}, values (1,2) gives True, but values (1,1) compares 1 against 2 and
    ''' gives False.
    ''' </summary>
    <Extension()> _
    Public Function ContainsAll(Of T)(ByVal list As IEnumerable(Of T), ByVal ParamArray values As T()) As Boolean
        Return list.Intersect(values).Count = values.Count
    End Function

    ''' <summary>
    ''' An empty table yields a new row from NewRow. That row has the table's columns with default
    ''' values but is detached, not added to the table.
    ''' </summary>
    <Extension()> _
    Public Function GetFirstRow(ByVal dt As DataTable) As DataRow
        If dt.Rows.Count > 0 Then
            Return dt.Rows(0)
        Else
            Return dt.NewRow
        End If
    End Function

    ''' <summary>
    ''' Replaces every occurrence of each find string in the order given, so later patterns see the
    ''' output of earlier ones. s.ChangeToChar("-", " ", "/") turns "a b/c" into "a-b-c". The result
    ''' is written back to the caller through ByRef.
    ''' </summary>
    <Extension()> _
    Public Sub ChangeToChar(ByRef str As String, ByVal replacement As String, ByVal ParamArray find As String())
        For Each f As String In find
            str = Replace(str, f, replacement)
        Next
    End Sub

    ''' <summary>
    ''' str is a ByVal copy, so ChangeToChar rewrites only the local copy, which is returned, and
    ''' the caller's string keeps its value.
    ''' </summary>
    <Extension()> _
    Public Function ReplaceMany(ByVal str As String, ByVal [replacement] As String, ByVal ParamArray [find] As String()) As String
        ChangeToChar(str, replacement, find)
        Return str
    End Function

    ''' <summary>
    ''' Delegates to a new instance of the shared utility service.
    ''' </summary>
    <Extension()> _
    Public Function NormComp(ByVal text As String) As String
        Return (New InovarServices.GLOBAL_.UtilService).NormComp(text)
    End Function

    ''' <summary>
    ''' Turns text into a quoted string literal in which single quotes, double quotes and line
    ''' breaks are written as chr() codes joined with +. Example: it's becomes 'it' + chr(39) + 's'.
    ''' Empty or Nothing text gives an empty quoted literal. When ComPlicas is False it gives an
    ''' empty string, and the outer quotes are left off in every case.
    ''' </summary>
    <Extension()> _
    Public Function ToCrystal(ByVal text As String, Optional ComPlicas As Boolean = True) As String

        If String.IsNullOrEmpty(text) Then Return If(ComPlicas, "''", "")
        Dim ret As String = text
        ' Quotes are handled before line breaks because the inserted ' + chr(n) + ' pieces contain
        ' single quotes themselves, and a later quote pass would escape those again.
        ret = Replace(ret, Chr(39), "' + chr(39) + '")    'Comillas simples
        ret = Replace(ret, Chr(34), "' + chr(34) + '")    'Comillas dobles
        ret = Replace(ret, " " & Chr(10), " ")         'LineFeed (La \n de php) cuando va precedido de espacio realmente es un espacio.
        ' The CR LF pair is replaced before lone CR and LF so it becomes a single chr(13) +
        ' chr(10) piece instead of two separate pieces.
        ret = Replace(ret, Chr(13) & Chr(10), "' + chr(13) + chr(10) + '") 'CarriageReturn (La \r de php)
        ret = Replace(ret, Chr(13), "' + chr(13) + '")    'CarriageReturn (La \r de php)
        ret = Replace(ret, Chr(10), "' + chr(10) + '")    'LineFeed (La \n de php)
        Return If(ComPlicas, Chr(39) & ret & Chr(39), ret)

    End Function

    ''' <summary>
    ''' Adds a column of type T and fills it with value in every existing row. The table ends with
    ''' no pending changes.
    ''' </summary>
    <Extension()> _
    Public Sub AddColumn(Of T)(ByRef dt As DataTable, ByVal columnName As String, ByVal value As T)
        dt.Columns.Add(columnName, GetType(T))
        dt.AcceptChanges()
        SetValue(dt, columnName, value)
    End Sub

    ''' <summary>
    ''' After the writes, AcceptChanges runs, so change tracking does not report these rows as
    ''' modified. A Nothing table is ignored.
    ''' </summary>
    <Extension()> _
    Public Sub SetValue(ByRef dt As DataTable, ByVal column As String, ByVal value As Object) 'Para todos los rows

        If dt Is Nothing Then Exit Sub

        For Each Row As DataRow In dt.Rows
            Row(column) = value
        Next
        dt.AcceptChanges()

    End Sub

    ''' <summary>
    ''' Same as above, but only for the rows that match filter, a DataTable.Select expression.
    ''' </summary>
    <Extension()> _
    Public Sub SetValue(ByRef dt As DataTable, ByVal column As String, ByVal value As Object, filter As String)

        If dt Is Nothing Then Exit Sub

        For Each Row As DataRow In dt.Select(filter)
            Row(column) = value
        Next
        dt.AcceptChanges()

    End Sub

    <Extension()> _
    Public Sub SetPage(ByRef dg As DataGridView, ByVal line As Integer)
        If dg.UseInternalPaging = False Then Exit Sub
        dg.CurrentPage = (line \ dg.ItemsPerPage) + 1
        dg.Update()
    End Sub

    ''' <summary>
    ''' Makes the given cell current only when the grid has rows and columns and both indexes are
    ''' within the upper bounds; otherwise nothing changes.
    ''' </summary>
    <Extension()> _
    Public Sub CellSelect(ByRef dg As DataGridView, ByVal column As Integer, ByVal row As Integer)
        Dim maxRow As Integer = dg.Rows.Count - 1
        Dim maxCol As Integer = dg.Columns.Count - 1
        If maxRow < 0 Then Exit Sub
        If maxCol < 0 Then Exit Sub
        If column > maxCol Then Exit Sub
        If row > maxRow Then Exit Sub
        ' The grid indexer takes the column first, then the row.
        dg.CurrentCell = dg(column, row)
    End Sub

    <Extension()> _
    Public Function HasRows(ByVal dt As DataTable) As Boolean
        If dt Is Nothing Then Return False
        Return dt.Rows.Count > 0
    End Function

    ''' <summary>
    ''' Strips from the text every character that appears anywhere in the mask, then checks whether
    ''' only blanks remain. Example: with mask 00/00/0000, the untouched text "  /  /    " loses its
    ''' slashes and is empty after Trim, so the result is True.
    ''' </summary>
    <Extension()> _
    Public Function IsEmpty(ByVal masked As MaskedTextBox) As Boolean
        Dim text As String = masked.Text
        For Each o As Char In masked.Mask
            text = Replace(text, o.ToString, "")
        Next
        Return Trim(text) = ""
    End Function

    ''' <summary>
    ''' Guards a SelectedValueChanged handler, and True means the handler should skip. It skips when
    ''' the combo is disabled, has no selection, or holds a value that is not a T. Otherwise it
    ''' compares the value with the one the previous call stored in Tag, then stores the current
    ''' value there. So the first call for a value returns False and a repeat of the same value
    ''' returns True. With canRepeatEvent the comparison is made against "-100" instead, so only a
    ''' value equal to that is skipped.
    ''' </summary>
    <Extension()> _
    Public Function SkipSelectedValueChanged(Of T)(ByRef combo As ComboBox, Optional ByVal canRepeatEvent As Boolean = False) As Boolean
        If combo.Enabled = False Then Return True
        If combo.SelectedItem Is Nothing Then Return True
        If TypeOf combo.SelectedValue IsNot T Then Return True
        Dim tag As Object = combo.Tag
        If tag Is Nothing OrElse canRepeatEvent Then tag = "-100"
        Dim result As Boolean = Object.Equals(combo.SelectedValue, tag)
        combo.Tag = combo.SelectedValue
        Return result
    End Function

    ''' <summary>
    ''' Takes the smaller of the last row index and (ItemsPerPage - 1) * CurrentPage. With 10 rows
    ''' per page, page 2 and 50 rows, that is min(49, 18) = 18.
    ''' </summary>
    <Extension()> _
    Public Function LastDisplayedRowIndex(ByVal dgv As DataGridView) As Integer
        Dim lastRowIndex As Integer = (dgv.Rows.Count - 1)
        Dim currPageLastRow As Integer = ((dgv.ItemsPerPage - 1) * dgv.CurrentPage)
        Return {lastRowIndex, currPageLastRow}.Min
    End Function

    ''' <summary>
    ''' True when a cell event should be ignored: the row index is outside 0 to Count - 1 (header
    ''' clicks give -1), the grid has no current row, or it has no rows. Or evaluates every operand.
    ''' </summary>
    <Extension()> _
    Public Function SkipCellClick(ByVal dg As DataGridView, ByVal e As DataGridViewCellEventArgs) As Boolean
        Return Not IsBetween(e.RowIndex, 0, (dg.Rows.Count - 1)) Or (dg.CurrentRow Is Nothing) Or dg.Rows.Count = 0
    End Function


#Region "DataTable to DataGrid"

    ''' <summary>
    ''' Rebuilds the grid from dt. The grid's own columns and rows are cleared first. Each table
    ''' column then gets one read-only, unsortable, non-resizable, centered text column, captioned
    ''' with the column name and named dgt plus the name without spaces. Width is shared equally, so
    ''' 600 px over 4 columns gives 150 each. Rows are added from each ItemArray, so values map to
    ''' grid columns by position.
    ''' </summary>
    <Extension()> _
    Public Sub ToDataGrid(ByVal dt As DataTable, ByRef grid As DataGridView)
        grid.Columns.Clear()
        grid.Clear()
        Dim columnWidth As Double = grid.Width / dt.Columns.Count
        For Each dcol As DataColumn In dt.Columns
            Dim col As New DataGridViewTextBoxColumn()
            col.AutoSizeMode = DataGridViewAutoSizeColumnMode.NotSet
            col.DefaultHeaderCellType = GetType(DataGridViewColumnHeaderCell)
            col.Frozen = False
            col.HeaderText = dcol.ColumnName
            col.Name = "dgt" & Replace(dcol.ColumnName, " ", "")
            col.ReadOnly = True
            col.Resizable = DataGridViewTriState.False
            col.SortMode = DataGridViewColumnSortMode.NotSortable
            col.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            col.Width = columnWidth
            grid.Columns.Add(col)
        Next
        grid.Update()
        For Each drow As DataRow In dt.Rows
            grid.Rows.Add(drow.ItemArray)
        Next
    End Sub

    ''' <summary>
    ''' Hides ctrl for timeout milliseconds without blocking the caller: a separate thread hides it,
    ''' sleeps, and then shows it again. The control and the timeout travel as one Object array
    ''' because a parameterized thread start takes a single argument.
    ''' </summary>
    <Extension()> _
    Public Sub DisableItAWhile(ByRef ctrl As Control, Optional ByVal timeout As Integer = 5000)

        Dim hideThread As New Thread(AddressOf DisableItAWhile_Run)
        hideThread.Start(New Object() {ctrl, timeout})

    End Sub

    ''' <summary>
    ''' Thread body for DisableItAWhile: args(0) is the control and args(1) is the timeout in
    ''' milliseconds.
    ''' </summary>
    Private Sub DisableItAWhile_Run(ByVal args As Object())

        Dim ctrl As Control = args(0)
        Dim timeout As Integer = args(1)

        ctrl.Visible = False
        ctrl.Update()
        Threading.Thread.Sleep(timeout)
        ctrl.Visible = True
        ctrl.Update()

    End Sub

    ''' <summary>
    ''' Shares out the width left over by the other visible columns equally among the visible
    ''' columns whose indexes are listed. Example: an 800 px grid with unlisted visible columns of
    ''' 100 and 200 px leaves 500, so two listed columns get 250 each. With no indexes listed,
    ''' nothing changes.
    ''' </summary>
    <Extension()> _
    Public Sub SetColumnsAutoSize(ByRef dgv As DataGridView, ByVal ParamArray columns As Int32())

        If columns.Count = 0 Then Exit Sub

        Dim width = dgv.Width
        For Each col As DataGridViewColumn In dgv.Columns
            If col.Visible = False Then Continue For
            If columns.Contains(col.Index) Then Continue For
            width -= col.Width
        Next
        ' width / Count is floating-point division, and the conversion to Integer rounds .5 to the
        ' nearest even number, so 501 / 2 gives 250.
        Dim spaceForEachColumn As Integer = width / columns.Count
        For Each col As DataGridViewColumn In dgv.Columns
            If col.Visible = False Then Continue For
            If columns.Contains(col.Index) = False Then Continue For
            col.Width = spaceForEachColumn
        Next

        dgv.Update(True)

    End Sub

#End Region

#Region "Set"

    ''' <summary>
    ''' Display and value members are set before DataSource so they are already in place when
    ''' binding happens. The Key/Value defaults match the tables made by ToDataTable from a
    ''' dictionary and by SetStructure.
    ''' </summary>
    <Extension()> _
    Public Sub SetDataSource(ByVal cmb As ComboBox, ByVal source As Object, Optional value As String = "Key", Optional display As String = "Value")
        cmb.DisplayMember = display
        cmb.ValueMember = value
        cmb.DataSource = source
    End Sub

    ''' <summary>
    ''' Same binding order for a combo column of a grid.
    ''' </summary>
    <Extension()> _
    Public Sub SetDataSource(ByVal cmb As DataGridViewComboBoxColumn, ByVal source As Object, Optional value As String = "Key", Optional display As String = "Value")
        cmb.DisplayMember = display
        cmb.ValueMember = value
        cmb.DataSource = source
    End Sub

    <Extension()> _
    Public Sub SetDataSource(ByRef chklst As CheckedListBox, ByVal source As Object, Optional value As String = "Key", Optional display As String = "Value")
        chklst.DisplayMember = display
        chklst.ValueMember = value
        chklst.DataSource = source
    End Sub

    ''' <summary>
    ''' Reads column from the selected row as a String, with an empty string when it can't be read.
    ''' </summary>
    <Extension()> _
    Public Function GetSelectedItem(ByVal cmb As ComboBox, ByVal column As String) As String
        Return cmb.GetSelectedItem(Of String)(column, "")
    End Function

    ''' <summary>
    ''' Reads the Key column as an Integer, with 0 when nothing usable is selected.
    ''' </summary>
    <Extension()> _
    Public Function GetSelectedItem(ByVal cmb As ComboBox) As Integer
        Return cmb.GetSelectedItem(Of Integer)("Key", 0)
    End Function

    ''' <summary>
    ''' Reads column from the selected item when it is a DataRow or DataRowView; any other item type
    ''' gives ifnot. Any exception while reading or converting to T, such as an unknown column, is
    ''' caught and also ends in ifnot.
    ''' </summary>
    <Extension()> _
    Public Function GetSelectedItem(Of T)(ByVal cmb As ComboBox, ByVal column As String, ByVal ifnot As T) As T
        Try
            Dim dataRow = TryCast(cmb.SelectedItem, DataRow)
            If dataRow IsNot Nothing AndAlso Not dataRow Is DBNull.Value Then
                Return dataRow(column)
            End If
            Dim dataRowView = TryCast(cmb.SelectedItem, DataRowView)
            If dataRowView IsNot Nothing AndAlso Not dataRowView Is DBNull.Value Then
                Return dataRowView(column)
            End If
        Catch
        End Try
        Return ifnot
    End Function

    ''' <summary>
    ''' Finds the source row for the value held in this row's cell of a combo column. The column's
    ''' DataSource, a DataTable or a DataView copied through ToTable, is filtered on ValueMember,
    ''' and column is read from the first match. Example: an Integer ValueMember Id with cell value
    ''' 7 builds the filter Id = 7, and a String member Name with it's builds Name = 'it''s'. No
    ''' source or no match gives ifnot.
    ''' </summary>
    <Extension()> _
     Public Function GetSelectedItem(Of T)(ByVal row As DataGridViewRow, ByVal cmb As DataGridViewComboBoxColumn, ByVal column As String, ByVal ifnot As T) As T

        Dim source = TryCast(cmb.DataSource, DataTable)
        If source Is Nothing Then
            Dim view = TryCast(cmb.DataSource, DataView)
            If view IsNot Nothing Then source = view.ToTable
        End If
        If source Is Nothing Then Return ifnot

        Dim filter As String = "{0} = {1}"
        Dim SelectedValue As Object = row.Cells(cmb.Index).Value
        ' String key columns need quotes in the Select filter, with the value's own quotes doubled,
        ' while numeric keys must stay unquoted.
        If source.Columns(cmb.ValueMember).DataType Is GetType(String) Then filter = "{0} = '{1}'" : SelectedValue = Convert.ToString(SelectedValue).Replace("'", "''")
        Dim rows As Data.DataRow() = source.Select(filter.FormatWith(cmb.ValueMember, SelectedValue))

        If rows.Length = 0 Then Return ifnot
        Return rows(0).Item(column)

    End Function

    ''' <summary>
    ''' Looks up the display value for value by scanning the rows of the combo's DataTable or
    ''' DataView. Object.Equals needs the same boxed type: an Integer 5 never matches a 5 stored in
    ''' an Int64 column, so that lookup returns ifCant.
    ''' </summary>
    <Extension()> _
    Public Function GetDisplayValue(Of TValue, TDisplay)(ByVal cmb As ComboBox, ByVal value As TValue, ByVal ifCant As TDisplay) As TDisplay

        Dim source = TryCast(cmb.DataSource, DataTable)
        If source Is Nothing Then
            Dim view = TryCast(cmb.DataSource, DataView)
            If view IsNot Nothing Then source = view.ToTable
        End If
        If source Is Nothing Then Return ifCant

        For Each Row As DataRow In source.Rows
            If Object.Equals(Row(cmb.ValueMember), value) = False Then Continue For
            Return Row(cmb.DisplayMember)
        Next
        Return ifCant

    End Function

    ''' <summary>
    ''' Copies the grid into a table whose columns are named after the grid columns' Name and typed
    ''' by ValueType, or String when ValueType is Nothing. Repeated names get a counter suffix, so
    ''' two columns named Total become Total and Total_2. When hiddenColumnsToo is False, hidden
    ''' columns are skipped in both the column loop and the cell loop, which keeps each row's values
    ''' aligned with the table's columns.
    ''' </summary>
    <Extension()> _
    Public Function ToDataTable(ByVal dgv As DataGridView, Optional hiddenColumnsToo As Boolean = True) As DataTable
        Dim dt As New DataTable
        Dim ColumnNamesRepeatedCount As New Dictionary(Of String, Integer)

        For Each c As DataGridViewColumn In dgv.Columns

            If hiddenColumnsToo = False AndAlso c.Visible = False Then Continue For

            'Verifica se há mais que uma coluna com a mesma "Text" em qq alínea (Datagridview, Datable, Ficheiro ou Base de Dados)
            Dim ColName As String = c.Name 'cabeçalho
            If ColumnNamesRepeatedCount.ContainsKey(ColName) Then
                ColumnNamesRepeatedCount(ColName) += 1
            Else
                ColumnNamesRepeatedCount(ColName) = 1
            End If
            If ColumnNamesRepeatedCount(ColName) > 1 Then ColName = ColName & "_" & ColumnNamesRepeatedCount(ColName)

            dt.Columns.Add(ColName, If(c.ValueType Is Nothing, GetType(String), c.ValueType))

        Next

        dt.AcceptChanges()
        For Each r As DataGridViewRow In dgv.Rows
            Dim row As New List(Of Object)
            For Each c As DataGridViewCell In r.Cells
                If hiddenColumnsToo = False AndAlso dgv.Columns(c.ColumnIndex).Visible = False Then Continue For
                row.Add(c.Value)
            Next
            dt.Rows.Add(row.ToArray)
        Next
        dt.AcceptChanges()

        Return dt

    End Function

    ''' <summary>
    ''' Like ToDataTable, but names columns by header text. It also leaves out image columns and any
    ''' column whose Name is in toExcludeColumnNames. Every filter is applied in the same way to
    ''' columns and to cells, because row values are matched to table columns by position.
    ''' </summary>
    <Extension()> _
    Public Function ToDataTableByHeaderText(ByVal dgv As DataGridView, Optional hiddenColumnsToo As Boolean = True, Optional toExcludeColumnNames As List(Of String) = Nothing) As DataTable

        Dim dt As New DataTable
        Dim ColumnHeaderTextRepeatedCount As New Dictionary(Of String, Integer)
        If toExcludeColumnNames Is Nothing Then toExcludeColumnNames = New List(Of String)

        For Each c As DataGridViewColumn In dgv.Columns

            If hiddenColumnsToo = False AndAlso c.Visible = False Then Continue For
            If toExcludeColumnNames.Contains(c.Name) Then Continue For
            If TypeOf c Is DataGridViewImageColumn Then Continue For
            Dim ColHeaderText = c.HeaderText

            'Verifica se há mais que uma coluna com a mesma "Text" em qq alínea (Datagridview, Datable, Ficheiro ou Base de Dados)
            If ColumnHeaderTextRepeatedCount.ContainsKey(ColHeaderText) Then
                ColumnHeaderTextRepeatedCount(ColHeaderText) += 1
            Else
                ColumnHeaderTextRepeatedCount(ColHeaderText) = 1
            End If
            If ColumnHeaderTextRepeatedCount(ColHeaderText) > 1 Then ColHeaderText = ColHeaderText & "_" & ColumnHeaderTextRepeatedCount(ColHeaderText)

            dt.Columns.Add(ColHeaderText, If(c.ValueType Is Nothing, GetType(String), c.ValueType))

        Next

        dt.AcceptChanges()

        For Each r As DataGridViewRow In dgv.Rows

            Dim row As New List(Of Object)

            For Each c As DataGridViewCell In r.Cells

                If TypeOf c Is DataGridViewImageCell Then Continue For
                Dim col = dgv.Columns(c.ColumnIndex)
                If hiddenColumnsToo = False AndAlso col.Visible = False Then Continue For
                If toExcludeColumnNames.Contains(col.Name) Then Continue For
                row.Add(c.Value)

            Next

            dt.Rows.Add(row.ToArray)

        Next

        dt.AcceptChanges()
        Return dt

    End Function

    ''' <summary>
    ''' Copies a ListView into an all-String table. Column names come from the header text with the
    ''' same _2, _3 suffixing, and each item's subitems fill the columns in order.
    ''' </summary>
    <Extension()> _
    Public Function ToDataTable(ByVal lstv As ListView) As DataTable
        Dim dt As New DataTable
        Dim ColumnNamesRepeatedCount As New Dictionary(Of String, Integer)
        For Each c As ColumnHeader In lstv.Columns
            'Verifica se há mais que uma coluna com a mesma "Text" em qq alínea (Datagridview, Datable, Ficheiro ou Base de Dados)
            Dim ColName As String = c.Text 'cabeçalho
            If ColumnNamesRepeatedCount.ContainsKey(ColName) Then
                ColumnNamesRepeatedCount(ColName) += 1
            Else
                ColumnNamesRepeatedCount(ColName) = 1
            End If
            If ColumnNamesRepeatedCount(ColName) > 1 Then ColName = ColName & "_" & ColumnNamesRepeatedCount(ColName)

            dt.Columns.Add(ColName, GetType(String))
        Next
        dt.AcceptChanges()
        For Each r As ListViewItem In lstv.Items
            Dim row As New List(Of String)
            For Each c As ListViewItem.ListViewSubItem In r.SubItems
                row.Add(c.Text)
            Next
            dt.Rows.Add(row.ToArray)
        Next
        dt.AcceptChanges()
        Return dt
    End Function


#End Region

    ''' <summary>
    ''' Returns the item's panel as T, or Nothing when the item is not a ListViewPanelItem or its
    ''' panel is not a T.
    ''' </summary>
    <Extension()> _
    Public Function TryCastObjectPanelTo(Of T As Control)(ByVal item As ListViewItem) As T

        Dim lip As ListViewPanelItem = TryCast(item, ListViewPanelItem)
        If lip Is Nothing Then Return Nothing
        Return TryCast(lip.Panel, T)

    End Function


    ''' <summary>
    ''' Builds a new dictionary from the entries of dics in argument order, followed by dic's own
    ''' entries. For a shared key dic wins, and among dics the later one wins. Example: dic {1:a}
    ''' with {1:b, 2:c} gives {1:a, 2:c}. None of the inputs is changed.
    ''' </summary>
    <Extension()> _
    Public Function Union(Of TKey, TValue)(ByVal dic As Dictionary(Of TKey, TValue), ByVal ParamArray dics As Dictionary(Of TKey, TValue)()) As Dictionary(Of TKey, TValue)

        Dim d As New Dictionary(Of TKey, TValue)

        For Each dd In dics
            For Each d1 As KeyValuePair(Of TKey, TValue) In dd
                d(d1.Key) = d1.Value
            Next
        Next

        For Each d1 As KeyValuePair(Of TKey, TValue) In dic
            d(d1.Key) = d1.Value
        Next

        Return d

    End Function

    ''' <summary>
    ''' Creates an empty table from alternating name and type entries: {"Id", GetType(Integer),
    ''' "Name", GetType(String)} yields the columns Id and Name.
    ''' </summary>
    <Extension()> _
    Public Function BuildDataTable(ByVal pairValues As Object()) As DataTable

        Dim dt As New DataTable
        For counter = 0 To pairValues.Count - 1 Step 2 '0 ; <2 ; >4
            Dim columnName As String = pairValues(counter).ToString
            Dim type As Type = pairValues(counter + 1)
            dt.Columns.Add(columnName, type)
        Next

        dt.AcceptChanges()
        Return dt
    End Function

    ''' <summary>
    ''' Creates an empty table whose columns come from the name/type pairs, in sequence order.
    ''' </summary>
    <Extension()> _
    Public Function ToDataTable(ByVal pairs As IEnumerable(Of Tuple(Of String, Type))) As DataTable
        Dim dt As New DataTable
        For Each pair In pairs
            dt.Columns.Add(pair.Item1, pair.Item2)
        Next
        dt.AcceptChanges()
        Return dt
    End Function

    ''' <summary>
    ''' Reads column from every checked item. Each checked item must be a DataRowView, since the For
    ''' Each cast throws otherwise.
    ''' </summary>
    <Extension()> _
    Public Function GetCheckedItemsValue(Of T)(ByVal chkListBox As CheckedListBox, ByVal column As String) As List(Of T)
        Dim list As New List(Of T)
        For Each item As DataRowView In chkListBox.CheckedItems
            list.Add(item(column))
        Next
        Return list
    End Function

    ''' <summary>
    ''' Reads column from drv, returning ifCant for a Nothing row or for a cell that is Nothing or
    ''' DBNull.
    ''' </summary>
    <Extension()> _
    Public Function [Try](Of T)(ByVal drv As DataRowView, ByVal column As String, ByVal ifCant As T) As T
        If drv Is Nothing Then Return ifCant
        If drv(column) Is Nothing Then Return ifCant
        If drv(column) Is DBNull.Value Then Return ifCant
        Return drv(column)
    End Function

    ''' <summary>
    ''' Returns SelectedValue converted to T, or ifCant when nothing is selected.
    ''' </summary>
    <Extension()> _
    Public Function GetValue(Of T)(ByVal cmb As ComboBox, ByVal ifCant As T) As T
        If cmb.SelectedItem Is Nothing Then Return ifCant
        Return CType(cmb.SelectedValue, T)
    End Function

    <Extension()> _
    Public Function ToInt(ByVal bool As Boolean) As Integer
        Return If(bool, 1, 0)
    End Function

    ''' <summary>
    ''' Closes and disposes every stream, then empties the list so no disposed stream stays in it.
    ''' </summary>
    <Extension()> _
    Public Sub Clean(ByRef list As List(Of IO.Stream))
        For Each strm In list
            strm.Close()
            strm.Dispose()
        Next
        list.Clear()
    End Sub

    <Extension()> _
    Public Sub AddValue(ByRef dg As DataGridView, ByVal row As Integer, ByVal column As Integer, ByVal value As Object)
        dg.Item(column, row).Value = value
    End Sub

    ''' <summary>
    ''' Writes value into the cell at column index column in every row.
    ''' </summary>
    <Extension()> _
    Public Sub SetValue(ByRef dg As DataGridView, ByVal column As Integer, ByVal value As Object)
        For Each row As DataGridViewRow In dg.Rows
            row.Cells(column).Value = value
        Next
    End Sub

    ''' <summary>
    ''' Same as the ComboBox reader but without its exception guard, so a bad column or a failed
    ''' conversion throws here.
    ''' </summary>
    <Extension()> _
    Public Function GetSelectedItem(Of T)(ByVal lb As ListBox, ByVal column As String, ByVal ifnot As T) As T
        Dim dr = TryCast(lb.SelectedItem, DataRow)
        If dr IsNot Nothing Then Return dr(column)
        Dim drv = TryCast(lb.SelectedItem, DataRowView)
        If drv IsNot Nothing Then Return drv(column)
        Return ifnot
    End Function

    ''' <summary>
    ''' Runs action on each element in enumeration order, on any IEnumerable and not only on List.
    ''' </summary>
    <Extension()> _
    Public Sub ForEach(Of T)(ByVal list As IEnumerable(Of T), ByVal action As Action(Of T))
        For Each e As T In list
            action.Invoke(e)
        Next
    End Sub

    ''' <summary>
    ''' Builds a dictionary from alternating key and value entries. A repeated key keeps its last
    ''' value: {1, "a", 1, "b"} gives {1: "b"}.
    ''' </summary>
    <Extension()> _
    Public Function ToDictionary(Of TKey, TValue)(ByVal pairValues As Object()) As Dictionary(Of TKey, TValue)
        Dim dic As New Dictionary(Of TKey, TValue)
        For counter = 0 To pairValues.Count - 1 Step 2
            Dim key As TKey = pairValues(counter)
            Dim value As TValue = pairValues(counter + 1)
            dic(key) = value
        Next
        Return dic
    End Function


    ''' <summary>
    ''' Structure-only copy: Clone carries over the columns and constraints but no rows.
    ''' </summary>
    <Extension()> _
    Public Function GetSchema(ByVal dt As DataTable) As DataTable

        Dim aux = dt.Clone
        aux.Rows.Clear()
        aux.AcceptChanges()
        Return aux

    End Function

    ''' <summary>
    ''' Requires at least one row, since the index is Count - 1.
    ''' </summary>
    <Extension()> _
    Public Function GetLastRow(ByRef dt As DataTable) As DataRow
        Return dt.Rows(dt.Rows.Count - 1)
    End Function

    ''' <summary>
    ''' Merges each table of ds into dt in order. When ignoreEmptys is True, tables that are Nothing
    ''' or have no rows are skipped.
    ''' </summary>
    <Extension()> _
    Public Sub Merge(ByRef dt As DataTable, ByVal ds As DataSet, Optional ByVal ignoreEmptys As Boolean = True)
        For Each table As DataTable In ds.Tables
            If ignoreEmptys AndAlso HasRows(table) = False Then Continue For
            dt.Merge(table)
        Next
    End Sub

    <Extension()> _
    Public Sub AddItem(ByRef combo As ComboBox, ByVal item As String)
        combo.Items.Add(item)
    End Sub

    ''' <summary>
    ''' Sizes the grid to show every row without scrolling, assuming all rows are as tall as the
    ''' first. Ten 22 px rows under a 24 px header give 10 * 22 + 24 + 5 = 249. With no rows, only
    ''' the header and the 5 px remain.
    ''' </summary>
    <Extension()> _
    Public Sub SetAutoHeight(ByRef dg As DataGridView)
        Dim H As Integer = 0
        If dg.Rows.Count > 0 Then H = dg.Rows(0).Height
        dg.Height = (dg.Rows.Count * H) + dg.ColumnHeadersHeight + 5
        dg.Update()
    End Sub

    ''' <summary>
    ''' Height becomes the sum of all child heights, visible or not, with margins ignored.
    ''' </summary>
    <Extension()> _
    Public Sub SetAutoHeight(ByRef fpnl As FlowLayoutPanel)
        Dim height As Integer = 0
        For Each c As Control In fpnl.Controls
            height += c.Height
        Next
        fpnl.Height = height
        fpnl.Update()
    End Sub

    <Extension()> _
    Public Sub SetAutoHeight(ByRef pnl As Panel)
        Dim height As Integer = 0
        For Each c As Control In pnl.Controls
            height += c.Height
        Next
        pnl.Height = height
        pnl.Update()
    End Sub

    ''' <summary>
    ''' Width becomes that of the widest child; a panel without children keeps its width.
    ''' </summary>
    <Extension()> _
    Public Sub SetAutoWidth(ByRef fpnl As FlowLayoutPanel)
        Dim widths As New List(Of Integer)
        For Each c As Control In fpnl.Controls
            widths.Add(c.Width)
        Next
        If widths.Any = False Then Exit Sub
        fpnl.Width = widths.Max
        fpnl.Update()
    End Sub

    ''' <summary>
    ''' Only visible children count. Each adds its height plus its top and bottom margins plus 2 px
    ''' per term, so height 20 with margins 3 and 3 adds 20 + 3 + 3 + 6 = 32.
    ''' </summary>
    <Extension()> _
    Public Sub SetAutoHeightControlsVisibles(ByRef fpnl As FlowLayoutPanel)
        Dim height As Integer = 0
        For Each c As Control In fpnl.Controls
            If c.Visible Then height += c.Height + 2
            If c.Visible Then height += c.Margin.Top + 2
            If c.Visible Then height += c.Margin.Bottom + 2
        Next
        fpnl.Height = height
        fpnl.Update()
    End Sub

    ''' <summary>
    ''' One tuple per entry, in enumeration order.
    ''' </summary>
    <Extension()>
    Public Function ToTuple(Of TKey, TValue)(ByVal dict As Dictionary(Of TKey, TValue)) As List(Of Tuple(Of TKey, TValue))
        Dim list As New List(Of Tuple(Of TKey, TValue))
        For Each r As KeyValuePair(Of TKey, TValue) In dict
            list.Add(Tuple.Create(Of TKey, TValue)(r.Key, r.Value))
        Next
        Return list
    End Function

    ''' <summary>
    ''' Zero gives an empty string; any other value gives its decimal text.
    ''' </summary>
    <Extension()> _
    Public Function IfZeroReturnEmpty(ByVal val As Integer) As String
        If val = 0 Then Return ""
        Return val
    End Function

    ''' <summary>
    ''' Adds 50 to each channel, capped at 255, so (220, 100, 0) becomes (255, 150, 50). The result
    ''' is fully opaque, whatever the alpha of c.
    ''' </summary>
    <Extension()>
    Public Function LightenColor(ByVal c As Color) As Color
        Dim r = Math.Min(c.R + 50, 255)
        Dim g = Math.Min(c.G + 50, 255)
        Dim b = Math.Min(c.B + 50, 255)
        Return System.Drawing.Color.FromArgb(r, g, b)
    End Function

    ''' <summary>
    ''' Selects the first page whose Visible is True. If there is none, the selection is left
    ''' unchanged.
    ''' </summary>
    <Extension()>
    Public Sub SelectedFirstVisibleItem(ByRef tab As TabControl)
        For Each page As TabPage In tab.TabPages
            If page.Visible = False Then Continue For
            tab.SelectedItem = page
            Exit Sub
        Next
    End Sub

    ''' <summary>
    ''' Same as above, but tests Enabled instead of Visible.
    ''' </summary>
    <Extension()>
    Public Sub SelectedFirstEnabledItem(ByRef tab As TabControl)
        For Each page As TabPage In tab.TabPages
            If page.Enabled = False Then Continue For
            tab.SelectedItem = page
            Exit Sub
        Next
    End Sub


    ''' <summary>
    ''' Nothing gives an empty string. Otherwise the date is turned into text, parsed back, and
    ''' formatted by the shared date helper.
    ''' </summary>
    <Extension()>
    Public Function To_ddmmyyyyhhmmss(ByVal data As Nullable(Of Date)) As String
        If Not data.HasValue Then Return ""
        Dim d As Date
        Date.TryParse(data, d)
        Return InovarMais.Core.Extensions.Dates.To_ddmmyyyyhhmmss(d)
    End Function

    ''' <summary>
    ''' Gives an empty string when the shared date helper rejects the value, or when its date part
    ''' equals the sentinel date checked below, whatever the time of day. Otherwise it gives that
    ''' helper's zero-padded date text.
    ''' </summary>
    <Extension()>
    Public Function IfDefaultDateReturnEmpty(ByVal data As Date) As String
        If Not InovarMais.Core.Extensions.Dates.IsDate(data) Then Return ""
        Dim d As Date
        Date.TryParse(data, d)
        ' Dropping the time means a sentinel date that carries a time of day still counts as
        ' empty.
        Dim curr = New Date(d.Year, d.Month, d.Day)
        If curr = New Date(1900, 1, 1) Then Return ""
        Return InovarMais.Core.Extensions.Dates.To_ddmmyyyy_ZeroPadded(d)
    End Function

    ''' <summary>
    ''' Max of the selected Integer values, or 0 for an empty source.
    ''' </summary>
    <Extension()>
    Public Function GetMax(Of TSource)(ByVal source As IEnumerable(Of TSource), selector As Func(Of TSource, Integer)) As Integer
        If source.Count = 0 Then Return 0
        Return source.Max(selector)
    End Function

    ''' <summary>
    ''' The loop appends value counter times to an initial copy, so the result holds counter + 1
    ''' copies: Repeat("-", 3) gives "----" and Repeat("-", 0) gives "-".
    ''' </summary>
    <Extension()>
    Public Function Repeat(value As String, counter As Integer) As String
        Dim str As String = value
        For i = 1 To counter
            str &= value
        Next
        Return str
    End Function

    ''' <summary>
    ''' Reads column from the first row, or ifCant when there are no rows or the cell is Nothing.
    ''' </summary>
    <Extension()>
    Public Function TryFirstCell(Of T)(ByVal dr As IEnumerable(Of DataRow), ByVal column As String, ByVal ifCant As T) As T
        If dr.Count = 0 Then Return ifCant
        Dim r = dr.First
        If r(column) Is Nothing Then Return ifCant
        Return r(column)
    End Function

    ''' <summary>
    ''' Default Key/Value layout, with Integer keys and String values.
    ''' </summary>
    <Extension()>
    Public Sub SetStructure(ByRef dt As DataTable)
        SetStructure(Of Integer, String)(dt)
    End Sub

    ''' <summary>
    ''' Adds Key and Value columns typed TKey and TValue. This is the same layout ToDataTable builds
    ''' from a dictionary, ready for the defaults of SetDataSource.
    ''' </summary>
    <Extension()>
    Public Sub SetStructure(Of TKey, TValue)(ByRef dt As DataTable)
        dt.Columns.Add("Key", GetType(TKey))
        dt.Columns.Add("Value", GetType(TValue))
        dt.AcceptChanges()
    End Sub

    ''' <summary>
    ''' Sets ReadOnly on every column named by the shared column-name helper.
    ''' </summary>
    <Extension()> _
    Public Sub ColumnsAsReadOnly(ByRef dt As DataTable, Optional ByVal [readOnly] As Boolean = True)
        For Each c As String In InovarMais.Core.Extensions.Data.DataTables.ColumnNames(dt)
            dt.Columns(c).ReadOnly = [readOnly]
        Next
        dt.AcceptChanges()
    End Sub


    ''' <summary>
    ''' Returns a row's Tag as T: the current row when rowIndex is -1, otherwise the row at
    ''' rowIndex. Nothing comes back for an empty grid, an index below -1 or above Count, a missing
    ''' row, or a row without a tag.
    ''' </summary>
    <Extension()> _
    Public Function CurrentTag(Of T)(ByVal dg As DataGridView, Optional rowIndex As Integer = -1) As T

        If dg.Rows.Count = 0 Then Return Nothing
        If Not UiExtensions.IsBetween(rowIndex, -1, dg.Rows.Count) Then Return Nothing
        Dim row = dg.CurrentRow
        If rowIndex >= 0 Then
            row = dg.Rows(rowIndex)
        End If
        If row Is Nothing Then Return Nothing
        If row.Tag Is Nothing Then Return Nothing

        Return row.Tag

    End Function

    ''' <summary>
    ''' Replaces the caller's record with the instance NewFromXML builds from xml; ByRef is what
    ''' lets the new object reach the caller.
    ''' </summary>
    <Extension()> _
    Public Sub FromXML(Of T As {RecordBase(Of T), New})(ByRef table As RecordBase(Of T), ByVal xml As String)
        table = table.NewFromXML(xml)
    End Sub

    ''' <summary>
    ''' Mid with guards: an empty string comes back when start is below 1 or lenght exceeds the
    ''' string's length. Otherwise Mid's 1-based rules apply, so TryMid("abcdef", 3, 2) gives "cd".
    ''' </summary>
    <Extension()> _
    Public Function TryMid(ByVal str As String, ByVal start As Integer, ByVal lenght As Integer) As String
        Return If(start < 1, "", If(lenght > str.Length, "", Mid(str, start, lenght)))
    End Function

    ''' <summary>
    ''' Pushes from the last element to the first, so the first element ends on top and {a, b, c}
    ''' pops as a, b, c.
    ''' </summary>
    <Extension()> _
    Public Function ToStack(Of T)(ByVal values As IEnumerable(Of T)) As Stack(Of T)
        Dim stack As New Stack(Of T)
        For index = values.Count - 1 To 0 Step -1
            stack.Push(values(index))
        Next
        Return stack
    End Function

    ''' <summary>
    ''' Pops up to length items in pop order and stops early when the stack runs out, so an empty
    ''' stack gives an empty list.
    ''' </summary>
    <Extension()> _
    Public Function Pop(Of T)(ByRef stack As Stack(Of T), Optional ByVal length As Integer = 1) As IEnumerable(Of T)
        Dim list As New List(Of T)
        For count = 1 To length
            If stack.Count = 0 Then Exit For
            list.Add(stack.Pop)
        Next
        Return list
    End Function

    ''' <summary>
    ''' Runs work only when the posted __EVENTARGUMENT equals postBackId. A missing argument reads
    ''' as an empty string.
    ''' </summary>
    <Extension()> _
    Public Sub IfCustomPostBackDo(ByVal page As System.Web.UI.Page, ByVal postBackId As String, ByVal work As Action)
        If UiExtensions.GetPostBackEventArgument(page) <> postBackId Then Exit Sub
        If work Is Nothing Then Exit Sub
        work.Invoke()
    End Sub


    ''' <summary>
    ''' Runs work when the posted __EVENTTARGET equals postBackSource, and hands it the posted
    ''' __EVENTARGUMENT.
    ''' </summary>
    <Extension()> _
    Public Sub IfCustomPostBackDo(ByVal page As System.Web.UI.Page, ByVal postBackSource As String, ByVal work As Action(Of String))
        If UiExtensions.GetPostBackEventTarget(page) <> postBackSource Then Exit Sub
        If work Is Nothing Then Exit Sub
        work.Invoke(UiExtensions.GetPostBackEventArgument(page))
    End Sub
    ''' <summary>
    ''' Reads the ASP.NET postback argument field from the request, with an empty string when it is
    ''' absent.
    ''' </summary>
    <Extension()> _
    Public Function GetPostBackEventArgument(ByVal page As System.Web.UI.Page) As String
        If page.Request("__EVENTARGUMENT") Is Nothing Then Return ""
        Return page.Request("__EVENTARGUMENT")
    End Function

    ''' <summary>
    ''' Reads the ASP.NET postback target field from the request, with an empty string when it is
    ''' absent.
    ''' </summary>
    <Extension()> _
    Public Function GetPostBackEventTarget(ByVal page As System.Web.UI.Page) As String
        If page.Request("__EVENTTARGET") Is Nothing Then Return ""
        Return page.Request("__EVENTTARGET")
    End Function

    ''' <summary>
    ''' Asks the shared date helper for the next date on weekDay. When value already falls on
    ''' weekDay, the search handed to the helper starts from the following day.
    ''' </summary>
    <Extension()> _
    Public Function GetOfNextWeek(ByVal value As DateTime, ByVal weekDay As DayOfWeek) As DateTime
        If value.DayOfWeek = weekDay Then
            Return InovarMais.Core.Extensions.Dates.GetNext(value.AddDays(1), weekDay)
        Else
            Return InovarMais.Core.Extensions.Dates.GetNext(value, weekDay)
        End If
    End Function

    ''' <summary>
    ''' Name of the enum member equal to item; T must be an enum type.
    ''' </summary>
    <Extension()> _
    Public Function GetName(Of T)(ByVal item As T) As String
        Return [Enum].GetName(GetType(T), item)
    End Function

    ''' <summary>
    ''' Removes the row from the grid that owns it and then refreshes that grid. Nothing is ignored.
    ''' </summary>
    <Extension()> _
    Public Sub Remove(ByRef row As DataGridViewRow)
        If row Is Nothing Then Exit Sub
        Dim grid = row.DataGridView
        grid.Rows.Remove(row)
        grid.Update()
    End Sub

    ''' <summary>
    ''' Fonts are replaced, not edited: the new font keeps the family, size and unit and takes the
    ''' given style.
    ''' </summary>
    <Extension()> _
    Public Sub SetHeaderFontStyle(ByRef dg As DataGridView, style As System.Drawing.FontStyle)
        Dim s = dg.ColumnHeadersDefaultCellStyle.Font
        dg.ColumnHeadersDefaultCellStyle.Font = New System.Drawing.Font(s.FontFamily, s.Size, style, s.Unit)
        dg.Update()
    End Sub

    ''' <summary>
    ''' Shows message in ctrl, and a separate thread clears and hides it again after three seconds.
    ''' The caller returns at once.
    ''' </summary>
    <Extension()> _
    Public Sub ShowToast(ByRef ctrl As Control, ByVal message As String)
        ctrl.Text = message
        ctrl.Visible = True
        Dim hideThread As New Thread(AddressOf HideToast)
        hideThread.Start(ctrl)
    End Sub

    Private Sub HideToast(ByVal ctrl As Control)
        Threading.Thread.Sleep(3000)
        ctrl.Text = ""
        ctrl.Visible = False
    End Sub


    ''' <summary>
    ''' Joins the decimal code of every character with no separator, so "AB" gives "6566".
    ''' </summary>
    <Extension()> _
    Public Function ToASCII(ByVal value As String) As String
        Return String.Join("", value.Select(Function(x) Convert.ToInt32(x)))
    End Function


    'http://stackoverflow.com/a/217367
    <Extension()> _
    Public Sub Merge(Of Tkey, TValue)(ByRef item1 As Dictionary(Of Tkey, TValue), ByVal item2 As Dictionary(Of Tkey, TValue))
        ' Entries of item2 are written into item1, overwriting any value item1 had for the same
        ' key.
        For Each kv In item2
            item1(kv.Key) = kv.Value
        Next
    End Sub

    ''' <summary>
    ''' Removes the current row if there is one, and does nothing otherwise.
    ''' </summary>
    <Extension()> _
    Public Sub RemoveCurrentRow(ByVal dg As DataGridView)
        If dg.CurrentRow Is Nothing Then Return
        dg.Rows.Remove(dg.CurrentRow)
        dg.Update()
    End Sub

    ''' <summary>
    ''' Splits text into pieces of at most charsCountLimitForEachItem characters and prefers to cut
    ''' just after a sentence stop. The loop makes one piece per pass, so there are Ceiling(length /
    ''' limit) pieces. Each pass takes a window of the limit starting after the previous cut. Unless
    ''' it is producing the last piece, it cuts that window after its last '!', '?' or '.', and the
    ''' next window starts there. Text within the limit comes back as a single item.
    ''' </summary>
    <Extension()> _
    Public Function MidToList(ByVal text As String, ByVal charsCountLimitForEachItem As Integer) As List(Of String)
        Dim lenght = text.Length
        If lenght <= charsCountLimitForEachItem Then Return New String() {text}.ToList
        Dim stops As Char() = {"!"c, "?"c, "."c}
        Dim counter As Double = Math.Ceiling(lenght / charsCountLimitForEachItem)
        Dim lastStop As Integer = 0
        Dim list As New List(Of String)
        For index = 0 To lenght - 1 Step charsCountLimitForEachItem
            Dim aux = TryMid(text, lastStop + 1, charsCountLimitForEachItem)
            Dim aux_lastStop As Integer = aux.LastIndexOfAny(stops) + 1
            ' Example: with limit 6, "Hi. There!" gives a first window "Hi. Th" whose last stop
            ' ends at position 3. The first piece is therefore "Hi.", and the next window starts
            ' at the space.
            If aux_lastStop < index + charsCountLimitForEachItem AndAlso list.Count + 1 < counter Then
                list.Add(TryMid(text, lastStop + 1, aux_lastStop))
                lastStop += aux_lastStop
            Else
                list.Add(aux)
                lastStop += charsCountLimitForEachItem
            End If
        Next
        Return list
    End Function

    ''' <summary>
    ''' Colours rows by index, with even rows white and odd rows light grey. The text is dim grey,
    ''' regular, in the list's own font family and size.
    ''' </summary>
    <Extension()> _
    Public Sub ApplyStyle(ByRef lv As ListView)

        For Each i As ListViewItem In lv.Items
            i.BackColor = If(i.Index Mod 2 = 0, Color.White, Color.FromArgb(240, 240, 240))
            i.ForeColor = Color.DimGray
            i.Font = New Font(lv.Font, FontStyle.Regular)
        Next

    End Sub

    ''' <summary>
    ''' Pairs each element with its zero-based position.
    ''' </summary>
    <Extension()> _
    Public Function WithIndex(Of T)(ByVal values As IEnumerable(Of T)) As List(Of Tuple(Of Integer, T))
        Dim list As New List(Of Tuple(Of Integer, T))
        Dim counter As Integer = 0
        For Each value In values
            list.Add(Tuple.Create(Of Integer, T)(counter, value))
            counter += 1
        Next
        Return list
    End Function

    ''' <summary>
    ''' Widens the drop-down to fit the longest trimmed display text at 6 px per character. The
    ''' width is capped at 1000 px and is never narrower than the combo itself. Example: a
    ''' 40-character longest item gives 240 px, which is used when the combo is 200 px wide. The
    ''' scan stops once an item of 170 or more characters is found, since 170 * 6 already exceeds
    ''' the cap.
    ''' </summary>
    <Extension()>
    Public Sub TrySetAutoDropDownWidth(ByVal cmb As ComboBox)

        Dim source = TryCast(cmb.DataSource, DataTable)
        If source Is Nothing Then
            Dim view = TryCast(cmb.DataSource, DataView)
            If view IsNot Nothing Then source = view.ToTable
        End If
        If source Is Nothing Then Exit Sub

        Dim maxChar As Integer = 0
        For Each c As DataRow In source.Rows
            Dim aux As String = c(cmb.DisplayMember).ToString.Trim
            If aux.Length > maxChar Then maxChar = aux.Length
            If maxChar >= 170 Then Exit For
        Next

        Dim charWidth As Integer = maxChar * 6
        If charWidth > 1000 Then charWidth = 1000
        cmb.DropDownWidth = If(charWidth > cmb.Width, charWidth, cmb.Width)

    End Sub

    ''' <summary>
    ''' Fills {0}-style placeholders in the control's current text through FormatWith, so "Total:
    ''' {0}" with "5" becomes "Total: 5". The placeholders are used up, so a second call has nothing
    ''' left to fill.
    ''' </summary>
    <Extension()> _
    Public Sub SetFormatText(ByVal ctrl As Control, ByVal ParamArray args As String())
        ctrl.Text = ctrl.Text.FormatWith(args)
    End Sub

    ''' <summary>
    ''' Same as above, applied to the column's header text.
    ''' </summary>
    <Extension()> _
    Public Sub SetFormatText(ByVal ctrl As DataGridViewColumn, ByVal ParamArray args As String())
        ctrl.HeaderText = ctrl.HeaderText.FormatWith(args)
    End Sub

    ''' <summary>
    ''' Keys each property of obj's runtime type, not of T, by name. GetProperties without flags
    ''' returns public properties only.
    ''' </summary>
    <Extension()> _
    Public Function ExtractProps(Of T)(ByVal obj As T) As Dictionary(Of String, PropertyInfo)
        Return obj.GetType.GetProperties.ToDictionary(Of String, PropertyInfo)(Function(k) k.Name, Function(v) v)
    End Function

    ''' <summary>
    ''' True when the collection has a first item that is not Nothing. On an empty collection the
    ''' indexer throws, which is caught and gives False.
    ''' </summary>
    <Extension()> _
    Public Function Any(ByVal objCol As ComboBox.ObjectCollection) As Boolean
        Try
            Return Not objCol(0) Is Nothing
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Gives every cell of the row the same tooltip.
    ''' </summary>
    <Extension()> _
    Public Sub ToolTipText(ByRef row As DataGridViewRow, ByVal text As String)
        For Each c As DataGridViewCell In row.Cells
            c.ToolTipText = text
        Next
    End Sub

    ''' <summary>
    ''' Hides every page of the tab control, then refreshes it.
    ''' </summary>
    <Extension()> _
    Public Sub HideAll(ByRef tc As TabControl)
        For Each tp As TabPage In tc.TabPages
            tp.Hide()
        Next
        tc.Update()
    End Sub

    'verifica todos os  Control da colec  (para serem do tipo Control no COntrolCllectionBuilder
    <Extension()> _
    Public Sub ForceApplyCustomTemplate(ByVal control As Control, Optional ByVal ApplyToChildControls As Boolean = True)

        ' Walks the control tree depth first: a child's descendants are styled before the child,
        ' and the control passed in is styled last. The recursive call relies on the default True,
        ' the only value under which it runs.
        For Each control1 As Global.Gizmox.WebGUI.Forms.Control In control.Controls
            If control1.HasChildren Then
                If ApplyToChildControls Then ForceApplyCustomTemplate(control1)
            End If

            If control1.CustomTemplate.Trim <> "" Then
                InovarMais.Core.Web.Style.Styler.ForceApply(control1)
            End If
        Next

        If control.CustomTemplate <> "" Then
            InovarMais.Core.Web.Style.Styler.ForceApply(control)
        End If

    End Sub

    ''' <summary>
    ''' Text that cannot be parsed, including Nothing, gives an empty Nullable whose HasValue is
    ''' False.
    ''' </summary>
    <Extension()>
    Public Function ToNullableDate(ByVal source As String) As Nullable(Of Date)
        Dim d As New Nullable(Of Date)
        Dim parsed As Date
        If DateTime.TryParse(source, parsed) = True Then
            d = parsed
            Return d
        End If
        Return d
    End Function

    ''' <summary>
    ''' Returns the control hosted in the given subitem as T, or Nothing when either index is out of
    ''' range or the control is not a T. The addressed subitem must be a ListViewSubControlItem,
    ''' since DirectCast throws for any other kind.
    ''' </summary>
    <Extension()>
    Public Function GetControlAt(Of T As Control)(ByVal lv As ListView, rowIndex As Integer, columnIndex As Integer) As T
        If Not UiExtensions.IsBetween(rowIndex, 0, lv.Items.Count - 1) OrElse Not UiExtensions.IsBetween(columnIndex, 0, lv.Columns.Count - 1) Then Return Nothing
        Dim lvi As ListViewItem = lv.Items(rowIndex)
        Dim lvsi As ListViewItem.ListViewSubItem = lvi.SubItems(columnIndex)
        Dim subControl As ListViewItem.ListViewSubControlItem = DirectCast(lvsi, ListViewItem.ListViewSubControlItem)
        Return TryCast(subControl.Control, T)
    End Function

    ''' <summary>
    ''' Shortens a school name by turning a leading type phrase into its abbreviation and dropping a
    ''' trailing comma followed by nomeMunicipio. Example: "Escola Secundária X, Y" with
    ''' nomeMunicipio "Y" becomes "ES X". Replace acts on every occurrence of the phrase, not only
    ''' the leading one.
    ''' </summary>
    <Extension()>
    Public Function ReduzNomeEscolaMunicipio(nomeEscola As String, nomeMunicipio As String) As String
        ' Both capitalisations are tried because StartsWith is case-sensitive here.
        If nomeEscola.StartsWith("Jardim de infância") Then nomeEscola = nomeEscola.Replace("Jardim de infância", "JI")
        If nomeEscola.StartsWith("Jardim de Infância") Then nomeEscola = nomeEscola.Replace("Jardim de Infância", "JI")

        ' The longer Integrada phrase is checked first. Once it is replaced the name begins with
        ' EBI, so the plain Escola Básica check below no longer matches it.
        If nomeEscola.StartsWith("Escola Básica Integrada") Then nomeEscola = nomeEscola.Replace("Escola Básica Integrada", "EBI")
        If nomeEscola.StartsWith("Escola Básica") Then nomeEscola = nomeEscola.Replace("Escola Básica", "EB")
        If nomeEscola.StartsWith("Escola Secundária") Then nomeEscola = nomeEscola.Replace("Escola Secundária", "ES")

        'if is another municipality then we should display shor name for existing schools in other municipalities
        If nomeEscola.EndsWith(", " & nomeMunicipio) Then nomeEscola = nomeEscola.Replace(", " & nomeMunicipio, "")
        Return nomeEscola
    End Function


    ''' <summary>
    ''' Strips course-name prefixes and the Ensino Básico suffix: "Ensino Secundário, Ciências"
    ''' becomes "Ciências", and "Ensino Profissional" becomes "Profissional".
    ''' </summary>
    <Extension()>
    Public Function ReduzNomeCursoMunicipio(nomeCurso As String) As String

        ' The longer prefix goes first so its comma and space are removed with it. The other order
        ' would leave "Secundário, " behind.
        If nomeCurso.StartsWith("Ensino Secundário, ") Then nomeCurso = nomeCurso.Replace("Ensino Secundário, ", "")
        If nomeCurso.StartsWith("Ensino ") Then nomeCurso = nomeCurso.Replace("Ensino ", "")

        If nomeCurso.EndsWith(" do Ensino Básico") Then nomeCurso = nomeCurso.Replace(" do Ensino Básico", "")
        Return nomeCurso

    End Function

End Module
