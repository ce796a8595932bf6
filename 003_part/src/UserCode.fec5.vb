' Validates a date range from two pickers when the control is clicked, then shows one of five
' grids and reloads one data table for the record type chosen in ComboBox1. The reload can also be
' narrowed to one part number. Any failed check disables the report button, shows a message and
' cancels the event. Success enables the report button and rebuilds the filter on each click.
' Option Compare Text makes every string comparison here, such as Type = "全部", ignore letter case.
Option Compare Text
Imports System.Math
Imports Foxtable

Partial Public Module UserCode

    ''' <summary>
    ''' The ElseIf chain is tested top to bottom and only the first match runs, so the three
    ''' validation checks always win over the type branches. A Type matching none of the five names
    ''' leaves the grids, tables and button exactly as they were.
    ''' </summary>
    Sub Click_fec5fec5(ByVal e As ControlEventArgs)
        Dim Partnumber As String
        ' Date.Today has a midnight time part, so the future-date check compares against the start
        ' of the current day.
        Dim CurrentDate As Date = Date.Today
        Dim DateTimePicker2 As Foxtable.WinForm.DateTimePicker 'date time picker End
        Dim Type As String 'type
        Dim DateTimePicker1 As Foxtable.WinForm.DateTimePicker = e.Form.Controls("DateTimePicker1") 'date time picker begin
        DateTimePicker2 = e.Form.Controls("DateTimePicker2")
        Type = e.Form.Controls("ComboBox1").Value
        Partnumber = e.Form.Controls("产品编号").Value
        ' Empty pickers are caught first, so the comparisons in the following branches never
        ' receive Nothing.
        If DateTimePicker1.Value Is Nothing OrElse DateTimePicker2.Value Is Nothing Then
            e.Form.Controls("生成报表").Enabled = False
            MessageBox.Show("请输入开始日期和结束日期!", "错误提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
            e.Cancel = True

        ElseIf DateTimePicker1.Value > DateTimePicker2.Value Then
            e.Form.Controls("生成报表").Enabled = False
            MessageBox.Show("开始日期不能大于结束日期!", "错误提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
            e.Cancel = True
        ElseIf DateTimePicker1.Value > CurrentDate OrElse DateTimePicker2.Value > CurrentDate Then
            e.Form.Controls("生成报表").Enabled = False
            MessageBox.Show("开始日期或结束日期不能大于当天日期!", "错误提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
            e.Cancel = True
        ElseIf Type = "全部" Then
            e.Form.Controls("撤销销售").Visible = False
            e.Form.Controls("生成报表").Enabled = True
            e.Form.Controls("Table1").Visible = False   'stock table
            e.Form.Controls("Table2").Visible = False
            e.Form.Controls("Table3").Visible = False
            e.Form.Controls("Table4").Visible = False
            e.Form.Controls("Table5").Visible = True
            ' Clearing LoadFilter drops any filter left from an earlier click before the table
            ' reloads.
            DataTables("库存统计").LoadFilter = ""
            DataTables("库存统计").Load(True)
        ElseIf Type = "销售" AndAlso Partnumber = "" Then
            ' The 撤销销售 control is made visible only in the two sales branches; every other branch
            ' hides it.
            e.Form.Controls("撤销销售").Visible = True
            e.Form.Controls("生成报表").Enabled = True
            e.Form.Controls("Table1").Visible = True    ' sale By Date
            e.Form.Controls("Table2").Visible = False
            e.Form.Controls("Table3").Visible = False
            e.Form.Controls("Table4").Visible = False
            e.Form.Controls("Table5").Visible = False
            ' The date strings are placed inside # delimiters and joined with >= and <=, so both
            ' ends of the range are inclusive.
            DataTables("销售数据").LoadFilter = " [销售日期] >= #" & DateTimePicker1.Value & "#  and [销售日期] <= #" & DateTimePicker2.Value & "#"
            DataTables("销售数据").Load(True)
        ElseIf Type = "销售" AndAlso Partnumber <> "" Then
            e.Form.Controls("撤销销售").Visible = True
            e.Form.Controls("生成报表").Enabled = True
            e.Form.Controls("Table1").Visible = True    'sale By produce number And date
            e.Form.Controls("Table2").Visible = False
            e.Form.Controls("Table3").Visible = False
            e.Form.Controls("Table4").Visible = False
            e.Form.Controls("Table5").Visible = False
            ' Single quotes are doubled so the part number stays one literal: A'1 becomes '产品编号' =
            ' 'A''1'.
            DataTables("销售数据").LoadFilter = " [销售日期] >= #" & DateTimePicker1.Value & "#  and [销售日期] <= #" & DateTimePicker2.Value & "# and [产品编号] = '" & Partnumber.Replace("'", "''") & "'"
            DataTables("销售数据").Load(True)
        ElseIf Type = "入货" AndAlso Partnumber = "" Then
            e.Form.Controls("撤销销售").Visible = False
            e.Form.Controls("生成报表").Enabled = True
            e.Form.Controls("Table1").Visible = False   'In store by date table
            e.Form.Controls("Table2").Visible = True
            e.Form.Controls("Table3").Visible = False
            e.Form.Controls("Table4").Visible = False
            e.Form.Controls("Table5").Visible = False
            ' The same range test is applied to the 入库日期 column, so the date fields differ per
            ' table but the bounds do not.
            DataTables("入库记录").LoadFilter = " [入库日期] >= #" & DateTimePicker1.Value & "#  and [入库日期] <= #" & DateTimePicker2.Value & "#"
            DataTables("入库记录").Load(True)
        ElseIf Type = "入货" AndAlso Partnumber <> "" Then
            e.Form.Controls("撤销销售").Visible = False
            e.Form.Controls("生成报表").Enabled = True
            e.Form.Controls("Table1").Visible = False   'In store by produce number by Date table
            e.Form.Controls("Table2").Visible = True
            e.Form.Controls("Table3").Visible = False
            e.Form.Controls("Table4").Visible = False
            e.Form.Controls("Table5").Visible = False
            DataTables("入库记录").LoadFilter = " [入库日期] >= #" & DateTimePicker1.Value & "#  and [入库日期] <= #" & DateTimePicker2.Value & "# and [产品编号] = '" & Partnumber.Replace("'", "''") & "'"
            DataTables("入库记录").Load(True)
        ElseIf Type = "借货" AndAlso Partnumber = "" Then
            e.Form.Controls("撤销销售").Visible = False
            e.Form.Controls("生成报表").Enabled = True
            e.Form.Controls("Table1").Visible = False   'Borrow By Date table
            e.Form.Controls("Table2").Visible = False
            e.Form.Controls("Table3").Visible = True
            e.Form.Controls("Table4").Visible = False
            e.Form.Controls("Table5").Visible = False
            ' Only the grid for the loaded table is left visible, so earlier results from another
            ' type stay hidden.
            DataTables("借货记录").LoadFilter = " [借货日期] >= #" & DateTimePicker1.Value & "#  and [借货日期] <= #" & DateTimePicker2.Value & "#"
            DataTables("借货记录").Load(True)
        ElseIf Type = "借货" AndAlso Partnumber <> "" Then
            e.Form.Controls("撤销销售").Visible = False
            e.Form.Controls("生成报表").Enabled = True
            e.Form.Controls("Table1").Visible = False   'Borrow By Produce number And Date table
            e.Form.Controls("Table2").Visible = False
            e.Form.Controls("Table3").Visible = True
            e.Form.Controls("Table4").Visible = False
            e.Form.Controls("Table5").Visible = False
            DataTables("借货记录").LoadFilter = " [借货日期] >= #" & DateTimePicker1.Value & "#  and [借货日期] <= #" & DateTimePicker2.Value & "# and [产品编号] = '" & Partnumber.Replace("'", "''") & "'"
            DataTables("借货记录").Load(True)
        ElseIf Type = "还货" AndAlso Partnumber = "" Then
            e.Form.Controls("撤销销售").Visible = False
            e.Form.Controls("生成报表").Enabled = True
            e.Form.Controls("Table1").Visible = False   'return By Date table
            e.Form.Controls("Table2").Visible = False
            e.Form.Controls("Table3").Visible = False
            e.Form.Controls("Table4").Visible = True
            e.Form.Controls("Table5").Visible = False
            DataTables("还货记录").LoadFilter = " [还货日期] >= #" & DateTimePicker1.Value & "#  and [还货日期] <= #" & DateTimePicker2.Value & "#"
            DataTables("还货记录").Load(True)
        ElseIf Type = "还货" AndAlso Partnumber <> "" Then
            e.Form.Controls("撤销销售").Visible = False
            e.Form.Controls("生成报表").Enabled = True
            e.Form.Controls("Table1").Visible = False   'return by poduce number And date table
            e.Form.Controls("Table2").Visible = False
            e.Form.Controls("Table3").Visible = False
            e.Form.Controls("Table4").Visible = True
            e.Form.Controls("Table5").Visible = False
            ' The part-number clause is appended with and, so a row must match both the date range
            ' and the exact part number.
            DataTables("还货记录").LoadFilter = " [还货日期] >= #" & DateTimePicker1.Value & "#  and [还货日期] <= #" & DateTimePicker2.Value & "# and [产品编号] = '" & Partnumber.Replace("'", "''") & "'"
            ' This is the last branch, and there is no Else, so an unlisted type reloads nothing.
            DataTables("还货记录").Load(True)
        End If
    End Sub

End Module
