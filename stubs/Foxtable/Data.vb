' Stand-in for the Foxtable host: the data store. One XML file per table in the data folder;
' a table's loaded rows are an ADO.NET DataTable, and its filters use ADO.NET expression syntax.
Imports System.IO

Namespace Foxtable

    Public Class DataTableCollection
        Friend ReadOnly Items As New Dictionary(Of String, DataTable)

        Default Public ReadOnly Property Item(name As String) As DataTable
            Get
                Return Items(name)
            End Get
        End Property

        Public Sub Save()
            For Each t In Items.Values
                t.Save()
            Next
        End Sub
    End Class

    Public Class DataTable
        Public ReadOnly Name As String
        Friend Store As System.Data.DataTable
        Friend Loaded As System.Data.DataTable
        Friend File As String
        Friend Grid As Table
        Private NextId As Integer = 1
        Public Property LoadFilter As String = ""
        Public ReadOnly Property DataCols As New DataCols(Me)

        Friend Sub New(name As String, schema As System.Data.DataTable, file As String)
            Me.Name = name
            Me.File = file
            Store = schema
            If file IsNot Nothing AndAlso IO.File.Exists(file) Then
                Store = New System.Data.DataTable()
                Store.ReadXml(file)
            End If
            Store.AcceptChanges()
            If Store.Columns.Contains("id") Then
                For Each r As System.Data.DataRow In Store.Rows
                    NextId = Math.Max(NextId, CInt(r("id")) + 1)
                Next
            End If
            Loaded = Store.Clone()
            Grid = New Table(Me)
        End Sub

        ''' <summary>
        ''' The async argument is ignored in this stub, so rows always load at once before the call
        ''' returns; Foxtable's Load(True) can load in the background instead.
        ''' </summary>
        Public Sub Load(Optional async As Boolean = False)
            Loaded.Clear()
            For Each r In Store.Select(LoadFilter, Order(Store))
                Loaded.ImportRow(r)
            Next
            Loaded.AcceptChanges()
            Grid.Reset()
        End Sub

        Public Function Find(filter As String, Optional sort As String = "", Optional index As Integer = 0) As DataRow
            Dim found = Loaded.Select(filter, If(sort = "", Order(Loaded), sort))
            Return If(index < found.Length, New DataRow(found(index), Me), Nothing)
        End Function

        ' Rows keep the order they were added in (by id), whatever the filter.
        Friend Shared Function Order(t As System.Data.DataTable) As String
            Return If(t.Columns.Contains("id"), "[id]", "")
        End Function

        Public Function AddNew(Optional count As Integer = 1) As DataRow
            Dim r = Loaded.NewRow()
            If Loaded.Columns.Contains("id") Then
                r("id") = NextId
                NextId += 1
            End If
            Loaded.Rows.Add(r)
            Grid.Changed(r)
            Return New DataRow(r, Me)
        End Function

        Public Function Compute(expression As String, Optional filter As String = "") As Object
            Dim v = Loaded.Compute(expression, filter)
            Return If(IsDBNull(v), Nothing, v)
        End Function

        ' The column's distinct values in the loaded rows, "a|b|c".
        Public Function GetComboListString(column As String, Optional filter As String = "", Optional sort As String = "") As String
            Return String.Join("|", Loaded.Select(filter, sort).Select(Function(r) r(column).ToString()).Distinct())
        End Function

        ' Writes the loaded rows' additions, changes and deletions back to the store file.
        Public Sub Save()
            If File Is Nothing Then Return
            Dim changed = False
            For Each r As System.Data.DataRow In Loaded.Rows
                If r.RowState = System.Data.DataRowState.Unchanged Then Continue For
                changed = True
                If r.RowState = System.Data.DataRowState.Added Then
                    Store.ImportRow(r)
                    Continue For
                End If
                Dim id = r("id", If(r.RowState = System.Data.DataRowState.Deleted, System.Data.DataRowVersion.Original, System.Data.DataRowVersion.Current))
                Dim s = Store.Select("[id] = " & CInt(id))(0)
                If r.RowState = System.Data.DataRowState.Deleted Then
                    s.Delete()
                Else
                    For Each c As System.Data.DataColumn In Store.Columns
                        If c.Expression = "" Then s(c.ColumnName) = r(c.ColumnName)
                    Next
                End If
            Next
            Loaded.AcceptChanges()
            Store.AcceptChanges()
            If changed Then Store.WriteXml(File, System.Data.XmlWriteMode.WriteSchema)
        End Sub
    End Class

    Public Class DataRow
        Friend ReadOnly Row As System.Data.DataRow
        Private ReadOnly Owner As DataTable

        Friend Sub New(row As System.Data.DataRow, owner As DataTable)
            Me.Row = row
            Me.Owner = owner
        End Sub

        ' A null cell reads as Nothing; "" or Nothing stores null in a column that is not a string.
        Default Public Property Item(column As String) As Object
            Get
                Dim v = Row(column)
                Return If(IsDBNull(v), Nothing, v)
            End Get
            Set(value As Object)
                If value Is Nothing OrElse (TypeOf value Is String AndAlso value = "" AndAlso Row.Table.Columns(column).DataType IsNot GetType(String)) Then
                    Row(column) = DBNull.Value
                Else
                    Row(column) = value
                End If
                Owner.Grid.Changed(Row)
            End Set
        End Property

        Public Sub Delete()
            Row.Delete()
            Owner.Grid.Changed(Nothing)
        End Sub
    End Class

    Public Class DataCols
        Private ReadOnly Owner As DataTable

        Friend Sub New(owner As DataTable)
            Me.Owner = owner
        End Sub

        Public Sub Add(name As String, type As Type, expression As String)
            Owner.Loaded.Columns.Add(name, type, expression)
            Owner.Grid.Reset()
        End Sub
    End Class

    ' The grouped sums of one table (GroupTableBuilder) and their merge on the group columns.
    Public Class GroupTableBuilder
        Public ReadOnly Groups As New GroupDefs
        Public ReadOnly Totals As New GroupDefs
        Private ReadOnly Source As DataTable

        ''' <summary>
        ''' The name argument is ignored in this stub, and the result stays unnamed, whereas
        ''' Foxtable gives the built table that name.
        ''' </summary>
        Public Sub New(name As String, source As DataTable)
            Me.Source = source
        End Sub

        Public Function BuildDataSource() As fxDataSource
            Dim result As New System.Data.DataTable()
            For Each g In Groups.Items
                result.Columns.Add(g(0), Source.Loaded.Columns(g(0)).DataType)
            Next
            For Each t In Totals.Items
                result.Columns.Add(t(1), Source.Loaded.Columns(t(0)).DataType)
            Next
            For Each r As System.Data.DataRow In Source.Loaded.Rows
                Dim filter = String.Join(" And ", Groups.Items.Select(Function(g) Condition(g(0), r(g(0)))))
                If result.Select(filter).Length > 0 Then Continue For
                Dim values As New List(Of Object)
                For Each g In Groups.Items
                    values.Add(r(g(0)))
                Next
                For Each t In Totals.Items
                    values.Add(Source.Loaded.Compute("Sum([" & t(0) & "])", filter))
                Next
                result.Rows.Add(values.ToArray())
            Next
            Return New fxDataSource(result)
        End Function

        Friend Shared Function Condition(column As String, value As Object) As String
            If IsDBNull(value) Then Return "[" & column & "] Is Null"
            Return "[" & column & "] = '" & value.ToString().Replace("'", "''") & "'"
        End Function
    End Class

    Public Class GroupDefs
        Friend ReadOnly Items As New List(Of String())

        Public Sub AddDef(column As String, Optional caption As String = Nothing, Optional ignored As Boolean = False)
            Items.Add({column, If(caption, column)})
        End Sub
    End Class

    Public Class fxDataSource
        Friend ReadOnly Data As System.Data.DataTable

        Friend Sub New(data As System.Data.DataTable)
            Me.Data = data
        End Sub

        ' Adds the other source's columns, matching rows on the key columns; unmatched rows of
        ' the other source are appended.
        Public Sub Combine(keys() As String, other As fxDataSource, otherKeys() As String)
            Dim added = other.Data.Columns.Cast(Of System.Data.DataColumn).Where(Function(c) Not otherKeys.Contains(c.ColumnName)).ToList()
            For Each c In added
                Data.Columns.Add(c.ColumnName, c.DataType)
            Next
            For Each o As System.Data.DataRow In other.Data.Rows
                Dim filter = String.Join(" And ", Enumerable.Range(0, keys.Length).Select(Function(i) GroupTableBuilder.Condition(keys(i), o(otherKeys(i)))))
                Dim found = Data.Select(filter)
                Dim target As System.Data.DataRow
                If found.Length > 0 Then
                    target = found(0)
                Else
                    target = Data.NewRow()
                    For i = 0 To keys.Length - 1
                        target(keys(i)) = o(otherKeys(i))
                    Next
                    Data.Rows.Add(target)
                End If
                For Each c In added
                    target(c.ColumnName) = o(c.ColumnName)
                Next
            Next
        End Sub
    End Class

End Namespace
