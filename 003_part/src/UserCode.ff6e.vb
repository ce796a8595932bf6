' Loads the stock-statistics rows whose lent quantity is not zero, narrows the grid by the
' category, code and name typed on the form, then rebuilds subtotals by category and overall.
' Loading runs first because the filter and subtotals both act on the loaded rows.
Option Compare Text
Imports Foxtable

Partial Public Module UserCode
    Public Sub Click_ff6e7184(ByVal e As Foxtable.ControlEventArgs) '借出统计
        e.Form.Controls("统计类型").Text = "☆☆☆[ 统计类型- <借出统计> ]☆☆☆" '设置标题文本
        GlobalProperties.DataTables("库存统计").LoadFilter = " [借出数量] <> '0'" '设置加载筛选条件
        GlobalProperties.DataTables("库存统计").Load(True)
        GlobalProperties.Tables("库存统计").SetColVisibleWidth("产品编号|80|产品类别|70|产品名称|150|促销|50|零售单价|60|促销单价|60|借出数量|60|归还数量|60|剩余数量|60|可用数量|60|有效期至|82")
        '定义筛选条件
        Dim filter As String
        With e.Form.Controls("ComboBox1")
            If .Value IsNot Nothing Then
                ' Single quotes are doubled so a value containing an apostrophe stays inside the
                ' quoted literal.
                filter = "产品类别 = '" & CStr(.Value).Replace("'", "''") & "'"
            End If

        End With
        With e.Form.Controls("TextBox1")
            If .Value IsNot Nothing Then
                ' filter starts as Nothing, which compares equal to an empty string, so the first
                ' clause gets no " And " prefix.
                If filter > "" Then filter &= " And "
                filter &= "产品编号 like '%" & CStr(.Value).Replace("'", "''") & "%' "
            End If
        End With
        With e.Form.Controls("TextBox2")
            If .Value IsNot Nothing Then
                If filter > "" Then filter &= " And "
                filter &= "产品名称 like '%" & CStr(.Value).Replace("'", "''") & "%' "
            End If
        End With
        ' With no criteria, the previous Filter is cleared.
        If filter > "" Then
            GlobalProperties.Tables("库存统计").Filter = filter
        Else
            GlobalProperties.Tables("库存统计").Filter = ""
        End If

        With GlobalProperties.Tables("库存统计")
            ' Redraw is held until ResumeRedraw, so the grid repaints once after the subtotal
            ' groups are rebuilt.
            .StopRedraw()
            .SubtotalGroups.Clear() '清空所有小计组
            .GroupAboveData = False
            .TreeVisible = False
            .SpillNode = True

            Dim g As New SubtotalGroup
            g.Aggregate = AggregateEnum.Sum
            g.GroupOn = "产品类别"
            g.TotalOn = "借出数量,归还数量,剩余数量,可用数量"
            g.Caption = "[ {0} ] 小计:"
            .SubtotalGroups.Add(g)

            g = New SubtotalGroup
            g.Aggregate = AggregateEnum.Sum
            ' Grouping on "*" puts all rows in one group, giving a single grand-total row.
            g.GroupOn = "*"
            g.TotalOn = "借出数量,归还数量,剩余数量,可用数量"
            g.Caption = "总计:"
            .SubtotalGroups.Add(g)

            .Subtotal(False)
            .ResumeRedraw()
            ' Scrolls to the last row so the grand total is visible.
            .ShowCell(.Rows.Count(True) - 1, 0)
        End With

    End Sub
End Module
