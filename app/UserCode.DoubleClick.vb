' Loads the 清单列表 rows matching the current 发料清单查询窗口_Table1 row's 订单号, then opens 订单查询窗口.
Option Compare Text

Imports Foxtable

Partial Public Module UserCode

    Public Sub DoubleClick(ByVal e As Foxtable.RowColEventArgs)
        ' Appending "" turns a null 订单号 into text, and doubling single quotes keeps it inside the
        ' quoted filter value.
        DataTables("清单列表").LoadFilter = "[订单号] = '" & Replace(Tables("发料清单查询窗口_Table1").Current("订单号") & "", "'", "''") & "'"
        DataTables("清单列表").Load(True)
        Forms("订单查询窗口").Show(Int32.MaxValue, Int32.MaxValue)
    End Sub

End Module
