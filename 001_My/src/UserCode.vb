' Whenever a table's current row changes and the 还货 form is open, fills its price,
' outstanding-quantity and subtotal labels from the current 借货记录 row and clears the
' return-quantity and hint fields.
Option Compare Text
Imports System
Imports Foxtable
Imports Foxtable.GlobalProperties

Public Module UserCode

    Public Sub CurrentChanged(ByVal e As TableEventArgs)
        ' Only the event table's current row is checked here; the labels below always read the
        ' 借货记录 table's current row.
        If e.Table.Current Is Nothing Then
            Return
        End If

        '还货窗体
        If Forms("还货").Opened Then
            Forms("还货").Controls("单价").Text = Tables("借货记录").Current("借货单价") & " 元"
            Forms("还货").Controls("数量").Text = "未还数量: " & Tables("借货记录").Current("未还数量")
            Forms("还货").Controls("小计").Text = "金额小计:" & Tables("借货记录").Current("小计") & " 元"
            Forms("还货").Controls("归还数量").Value = ""
            Forms("还货").Controls("小计提示").Text = ""

        End If
    End Sub

End Module
