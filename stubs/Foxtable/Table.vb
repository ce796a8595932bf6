' Stand-in for the Foxtable host: the grid over a data table's loaded rows (filter, current row,
' subtotal rows, column layout, Excel export), shown in every form grid bound to the table.
Imports System.IO
Imports NPOI.HSSF.UserModel

Namespace Foxtable

    Public Class TableCollection
        Default Public ReadOnly Property Item(name As String) As Table
            Get
                Return GlobalProperties.DataTables(name).Grid
            End Get
        End Property
    End Class

    Public Enum AggregateEnum
        Sum
        Count
        Compose
    End Enum

    Public Class SubtotalGroup
        Public Property Aggregate As AggregateEnum
        Public Property GroupOn As String
        Public Property TotalOn As String
        Public Property Caption As String
    End Class

    Public Class SaveExcelFlags
        Public Property RowNumber As Boolean
        Public Property CellStyle As Boolean
    End Class

    Public Class Table
        Public ReadOnly DataTable As DataTable
        Public ReadOnly SubtotalGroups As New List(Of SubtotalGroup)
        Public Property GroupAboveData As Boolean
        Public Property TreeVisible As Boolean
        Public Property SpillNode As Boolean
        Friend CurrentChangedHandler As String
        Friend ReadOnly Grids As New List(Of DataGridView)
        Friend ReadOnly Bound As New List(Of KeyValuePair(Of WinForm.Control, String))
        Private _Filter As String = ""
        Private Subtotaled As Boolean
        Private Redraw As Boolean = True
        Private Columns As New List(Of KeyValuePair(Of String, Integer))
        ' The shown rows: a System.Data.DataRow, or an Object() of a subtotal row.
        Friend Shown As New List(Of Object)
        Private _Position As Integer = -1
        Private LastCurrent As Object

        Friend Sub New(owner As DataTable)
            DataTable = owner
        End Sub

        Public Property Filter As String
            Get
                Return _Filter
            End Get
            Set(value As String)
                _Filter = value
                Reset()
            End Set
        End Property

        Public ReadOnly Property Rows As New RowCollection(Me)

        Public Property Position As Integer
            Get
                Return _Position
            End Get
            Set(value As Integer)
                If value >= 0 AndAlso value < Shown.Count Then _Position = value
                Show()
            End Set
        End Property

        Public ReadOnly Property Current As DataRow
            Get
                If _Position < 0 OrElse _Position >= Shown.Count OrElse Not TypeOf Shown(_Position) Is System.Data.DataRow Then Return Nothing
                Return New DataRow(Shown(_Position), DataTable)
            End Get
        End Property

        Public WriteOnly Property DataSource As fxDataSource
            Set(value As fxDataSource)
                DataTable.Loaded = value.Data
                Columns.Clear()
                Reset()
            End Set
        End Property

        Friend Function DataRows() As List(Of System.Data.DataRow)
            Dim rows = DataTable.Loaded.Select(_Filter, DataTable.Order(DataTable.Loaded)).ToList()
            For Each g In SubtotalGroups
                If Subtotaled AndAlso g.GroupOn <> "*" Then
                    rows = rows.OrderBy(Function(r) r(g.GroupOn).ToString()).ToList()
                End If
            Next
            Return rows
        End Function

        ' Data or layout changed: rebuild the shown rows, keeping the current row where it stays.
        Friend Sub Changed(row As System.Data.DataRow)
            Dim keep = If(row IsNot Nothing AndAlso row.RowState = System.Data.DataRowState.Added AndAlso Not Shown.Contains(row), row, LastCurrent)
            Rebuild(keep)
        End Sub

        Friend Sub Reset()
            Subtotaled = False
            Rebuild(Nothing)
        End Sub

        Private Sub Rebuild(keep As Object)
            Dim rows = DataRows()
            Shown = rows.Cast(Of Object).ToList()
            If Subtotaled Then
                For Each g In SubtotalGroups.Where(Function(x) x.GroupOn <> "*")
                    Dim result As New List(Of Object)
                    Dim run As New List(Of System.Data.DataRow)
                    For i = 0 To Shown.Count
                        Dim r = If(i < Shown.Count, TryCast(Shown(i), System.Data.DataRow), Nothing)
                        If run.Count > 0 AndAlso (i = Shown.Count OrElse (r IsNot Nothing AndAlso r(g.GroupOn).ToString() <> run(0)(g.GroupOn).ToString())) Then
                            result.Add(TotalRow(g, run, run(0)(g.GroupOn)))
                            run.Clear()
                        End If
                        If i < Shown.Count Then
                            result.Add(Shown(i))
                            If r IsNot Nothing Then run.Add(r)
                        End If
                    Next
                    Shown = result
                Next
                For Each g In SubtotalGroups.Where(Function(x) x.GroupOn = "*")
                    Shown.Add(TotalRow(g, rows, ""))
                Next
            End If
            _Position = If(keep IsNot Nothing AndAlso Shown.Contains(keep), Shown.IndexOf(keep), If(Shown.Count > 0, 0, -1))
            Show()
        End Sub

        Private Function TotalRow(g As SubtotalGroup, rows As List(Of System.Data.DataRow), value As Object) As Object()
            Dim cells(DataTable.Loaded.Columns.Count - 1) As Object
            Dim captionAt = DataTable.Loaded.Columns.IndexOf(If(g.GroupOn = "*", ShownColumns()(0).Key, g.GroupOn))
            cells(captionAt) = String.Format(g.Caption, value)
            For Each c In g.TotalOn.Split(","c)
                Dim values = rows.Select(Function(r) r(c.Trim())).Where(Function(v) Not IsDBNull(v))
                cells(DataTable.Loaded.Columns.IndexOf(c.Trim())) = If(g.Aggregate = AggregateEnum.Count, values.Count(), values.Sum(Function(v) CDbl(v)))
            Next
            Return cells
        End Function

        Public Sub Subtotal(Optional ignored As Boolean = False)
            Subtotaled = True
            Rebuild(LastCurrent)
        End Sub

        Public Sub StopRedraw()
            Redraw = False
        End Sub

        Public Sub ResumeRedraw()
            Redraw = True
            Show()
        End Sub

        Public Function FindRow(row As DataRow) As Integer
            Return Shown.IndexOf(row.Row)
        End Function

        ''' <summary>
        ''' Only scrolls each grid so that the row comes first in view, and ignores column;
        ''' Foxtable's ShowCell brings the given cell, with its column, into view.
        ''' </summary>
        Public Sub ShowCell(row As Integer, column As Integer)
            Host.Filling = True
            For Each g In Grids
                If row >= 0 AndAlso row < g.Rows.Count Then g.FirstDisplayedScrollingRowIndex = row
            Next
            Host.Filling = False
        End Sub

        ' "col|width|col|width": only these columns are shown, with these widths.
        Public Sub SetColVisibleWidth(spec As String)
            Dim parts = spec.Split("|"c)
            Columns.Clear()
            For i = 0 To parts.Length - 2 Step 2
                Columns.Add(New KeyValuePair(Of String, Integer)(parts(i), CInt(parts(i + 1))))
            Next
            Show()
        End Sub

        Public Sub AutoSizeCols(Optional mode As Integer = 0)
            For Each g In Grids
                g.AutoResizeColumns()
            Next
        End Sub

        Friend Function ShownColumns() As List(Of KeyValuePair(Of String, Integer))
            If Columns.Count > 0 Then Return Columns
            Return DataTable.Loaded.Columns.Cast(Of System.Data.DataColumn).Select(Function(c) New KeyValuePair(Of String, Integer)(c.ColumnName, 90)).ToList()
        End Function

        Friend Function Cell(shownRow As Object, column As String) As Object
            If Not DataTable.Loaded.Columns.Contains(column) Then Return Nothing
            Dim v = If(TypeOf shownRow Is System.Data.DataRow, DirectCast(shownRow, System.Data.DataRow)(column), DirectCast(shownRow, Object())(DataTable.Loaded.Columns.IndexOf(column)))
            Return If(IsDBNull(v), Nothing, v)
        End Function

        ' Refreshes the form grids and raises CurrentChanged when the current row is another one.
        Private Sub Show()
            Dim now = If(_Position >= 0 AndAlso _Position < Shown.Count, Shown(_Position), Nothing)
            If Redraw Then
                Dim cols = ShownColumns()
                For Each g In Grids
                    Host.Filling = True
                    g.Columns.Clear()
                    For Each c In cols
                        g.Columns(g.Columns.Add(c.Key, c.Key)).Width = c.Value
                    Next
                    For Each r In Shown
                        g.Rows.Add(cols.Select(Function(c) Cell(r, c.Key)).ToArray())
                    Next
                    If _Position >= 0 AndAlso _Position < g.Rows.Count Then g.CurrentCell = g.Rows(_Position).Cells(0)
                    Host.Filling = False
                Next
            End If
            For Each b In Bound
                b.Key.Text = If(now Is Nothing, "", Cell(now, b.Value)?.ToString())
            Next
            If now IsNot LastCurrent Then
                LastCurrent = now
                If CurrentChangedHandler IsNot Nothing AndAlso now IsNot Nothing Then Host.Raise(CurrentChangedHandler, New TableEventArgs With {.Table = Me})
            End If
        End Sub

        ' Writes the shown rows and columns to a real .xls file.
        Public Sub SaveExcel(path As String, sheet As String, Optional flags As SaveExcelFlags = Nothing)
            path = Host.LocalPath(path)
            If IO.Path.GetDirectoryName(IO.Path.GetFullPath(path)) <> "" Then Directory.CreateDirectory(IO.Path.GetDirectoryName(IO.Path.GetFullPath(path)))
            Dim book As New HSSFWorkbook()
            Dim s = book.CreateSheet(sheet)
            Dim offset = If(flags IsNot Nothing AndAlso flags.RowNumber, 1, 0)
            Dim cols = ShownColumns()
            Dim header = s.CreateRow(0)
            For i = 0 To cols.Count - 1
                header.CreateCell(i + offset).SetCellValue(cols(i).Key)
            Next
            For r = 0 To Shown.Count - 1
                Dim row = s.CreateRow(r + 1)
                If offset = 1 Then row.CreateCell(0).SetCellValue(r + 1)
                For i = 0 To cols.Count - 1
                    Dim v = Cell(Shown(r), cols(i).Key)
                    If v Is Nothing Then Continue For
                    If TypeOf v Is Integer OrElse TypeOf v Is Double Then
                        row.CreateCell(i + offset).SetCellValue(CDbl(v))
                    Else
                        row.CreateCell(i + offset).SetCellValue(v.ToString())
                    End If
                Next
            Next
            Using f = IO.File.Create(path)
                book.Write(f)
            End Using
        End Sub
    End Class

    Public Class RowCollection
        Private ReadOnly Owner As Table

        Friend Sub New(owner As Table)
            Me.Owner = owner
        End Sub

        ' The data rows; with True, the subtotal rows too.
        Public Function Count(Optional withSubtotals As Boolean = False) As Integer
            Return If(withSubtotals, Owner.Shown.Count, Owner.Shown.OfType(Of System.Data.DataRow).Count())
        End Function
    End Class

End Namespace
