' Refreshes the 借货 form when a bound table's current record changes, but only if a record is
' current and that form is open. A frozen product is rejected first, then one with zero available
' quantity; both cases show an error and lock the quantity box. Otherwise, the discount and price
' are shown and quantity entry is enabled.
Option Compare Text

Imports Foxtable

Public Module UserCode

    Public Sub CurrentChanged(ByVal e As Foxtable.TableEventArgs)
        '当绑定的记录发生变化后发生
        If (e.Table.Current IsNot Nothing) AndAlso (GlobalProperties.Forms("借货").Opened = True) Then
            ' The frozen check comes first, so a frozen product with no stock shows the frozen
            ' message.
            If (e.Table.Current("冻结下架") = True) Then
                '显示错误信息
                GlobalProperties.Forms("借货").Controls("折扣率").Text = ""
                GlobalProperties.Forms("借货").Controls("成功").Text = ""
                GlobalProperties.Forms("借货").Controls("销售").Text = "未知"
                GlobalProperties.Forms("借货").Controls("错误").Text = "该商品已被冻结,不能借出!"
                GlobalProperties.Forms("借货").Controls("数量").Enabled = False
            ElseIf (e.Table.Current("可用数量") = 0) Then
                '显示错误信息
                GlobalProperties.Forms("借货").Controls("折扣率").Text = ""
                GlobalProperties.Forms("借货").Controls("销售").Text = "未知"
                GlobalProperties.Forms("借货").Controls("成功").Text = ""
                GlobalProperties.Forms("借货").Controls("错误").Text = "该商品没有库存可用!"
                GlobalProperties.Forms("借货").Controls("数量").Enabled = False
            Else
                '找出相应的产品类别并在相应的窗口中显示相应内容
                Dim category As String
                ' The category and price are read from the 库存统计 table's current row, not from
                ' e.Table.
                category = GlobalProperties.Tables("库存统计").Current("产品类别")
                Dim categoryRow As Foxtable.DataRow
                ' Single quotes are doubled so a category name containing an apostrophe stays
                ' valid inside the quoted filter.
                categoryRow = GlobalProperties.DataTables("产品类别").Find("[类别名称] = '" + Replace(category, "'", "''") + "' ", "", 0)
                GlobalProperties.Forms("借货").Controls("折扣率").Text = categoryRow("折扣") & " 折"
                GlobalProperties.Forms("借货").Controls("成功").Text = ""
                GlobalProperties.Forms("借货").Controls("错误").Text = ""
                GlobalProperties.Forms("借货").Controls("销售").Text = GlobalProperties.Tables("库存统计").Current("销售单价") & " 元"
                GlobalProperties.Forms("借货").Controls("数量").Enabled = True
            End If
            ' The quantity box is cleared in every branch, so no earlier entry carries over to the
            ' new record.
            GlobalProperties.Forms("借货").Controls("数量").value = ""
        End If

    End Sub

End Module
