' Event handlers for several Foxtable forms that share the global tables. One form's load handler
' fills two combo boxes with the distinct controlled list numbers from the 技术文件 connection, and
' its close handler clears the temporary table and reloads two client tables under a restrictive
' filter. Another form's load handler gives the current 清单列表 row the next 后工序 number, and its
' button undoes that numbering. A last button stamps change-order rows and saves them before
' switching forms.
Option Compare Text
Imports Foxtable

Partial Public Module UserCode
    Sub CheckedChanged_a414fe52(ByVal e As Foxtable.ControlEventArgs)
        ' Only the checked case is handled, so unchecking changes neither combo box.
        If e.Form.Controls("单选前工序清单").checked = True Then
            e.Form.Controls("前工序清单编号").Enabled = True
            ' The value is cleared before the control is disabled, so a stale 后工序 number cannot
            ' stay selected while 前工序 mode is active.
            e.Form.Controls("后工序清单编号").value = Nothing
            e.Form.Controls("后工序清单编号").Enabled = False
        End If
    End Sub

    Sub AfterLoad_a4c2bbad(ByVal e As Foxtable.FormEventArgs)
        e.Form.Controls("单选前工序清单").checked = True
        ' The temporary table is emptied on load so each opening starts without rows from an
        ' earlier session.
        GlobalProperties.DataTables("清单成本计算临时表").DataRows.Clear(True)
        Dim sql As New SQLCommand
        sql.ConnectionName = "技术文件"
        sql.CommandText = "SELECT DISTINCT 前工序清单编号 From {清单列表} where 前工序是否受控 = 1"
        Dim dt As Foxtable.DataTable = sql.ExecuteReader()
        Dim combo As Foxtable.WinForm.ComboBox

        combo = e.Form.Controls("前工序清单编号")
        combo.ComboList = dt.GetComboListString("前工序清单编号", "", "")

        Dim sql1 As New SQLCommand
        sql1.ConnectionName = "技术文件"
        sql1.CommandText = "SELECT DISTINCT 后工序清单编号 From {清单列表} where 后工序是否受控 = 1"
        Dim dt1 As Foxtable.DataTable = sql1.ExecuteReader()
        Dim combo1 As Foxtable.WinForm.ComboBox

        combo1 = e.Form.Controls("后工序清单编号")
        combo1.ComboList = dt1.GetComboListString("后工序清单编号", "", "")
    End Sub

    Sub AfterClose_a4c2bbad(ByVal e As Foxtable.FormEventArgs)
        GlobalProperties.DataTables("清单成本计算临时表").DataRows.Clear(True)
        GlobalProperties.DataTables("清单成本计算临时表").Save()
        ' Each table is reloaded with a filter on a null [_Identify], so the rows loaded while the
        ' form was open are not kept.
        GlobalProperties.DataTables("客户清单").LoadFilter = "[_Identify] is null"
        GlobalProperties.DataTables("客户清单").Load(True)
        GlobalProperties.DataTables("客户后工序清单").LoadFilter = "[_Identify] is null"
        GlobalProperties.DataTables("客户后工序清单").Load(True)
    End Sub

    Sub AfterLoad_a959648b(ByVal e As Foxtable.FormEventArgs)
        Dim combom As Foxtable.WinForm.ComboBox
        combom = e.Form.Controls("机型")
        combom.ComboList = GlobalProperties.DataTables("机壳结构清单对应表").GetComboListString("前壳型号", "", "")

        e.Form.Controls("后壳装箱").checked = True
        GlobalProperties.Tables("清单列表").Current.Locked = False
        Dim sql As New SQLCommand
        sql.ConnectionName = "技术文件"
        sql.CommandText = "Select Max(后工序序号) From {清单列表}"
        ' For example, if the highest stored 后工序序号 is 41, the row gets 42 and the number
        ' WP-KG-HGQ-00042, with Format padding it to five digits.
        Dim number As Integer = sql.ExecuteScalar()
        GlobalProperties.Tables("清单列表").Current("后工序序号") = number + 1
        GlobalProperties.Tables("清单列表").Current("后工序清单编号") = "WP-KG-HGQ-" & Format((number + 1), "00000")
        ' The row is saved at once so the next Max query already counts this number.
        GlobalProperties.Tables("清单列表").Current.Save()


    End Sub


    Sub Click_a97d8272(ByVal e As Foxtable.ControlEventArgs)
        GlobalProperties.Tables("清单列表").Current("后工序清单编号") = Nothing
        GlobalProperties.Tables("清单列表").Current("后工序序号") = Nothing
        GlobalProperties.Tables("清单列表").Current("机壳型号") = Nothing
        GlobalProperties.Tables("清单列表").Current("机型描述") = Nothing
        ' The numbering assigned on load is saved back as empty before the form closes.
        GlobalProperties.Tables("清单列表").Current.Save()
        GlobalProperties.Forms("后工序清单生成器").Close()
    End Sub

    Sub Click_a9de6251(ByVal e As Foxtable.ControlEventArgs)
        ' Rows without a 材料编码 are deleted first, so only the remaining rows get stamped.
        GlobalProperties.DataTables("技术文件更改单生成器_Table1").DeleteFor("材料编码 Is null")

        Dim dr As Foxtable.DataRow
        For Each dr In GlobalProperties.DataTables("技术文件更改单生成器_Table1").Select("物料编码" <> Nothing)
            dr("功能") = "配管参数/客户要求"
            ' Each stamped row takes the number of the change order currently selected in the
            ' list.
            dr("更改单号") = GlobalProperties.Tables("技术文件更改单列表").Current("技术文件更改单号")
        Next
        ' Both the list row and the rows are saved before the generator closes and the query
        ' window opens.
        GlobalProperties.Tables("技术文件更改单列表").Current.Save()
        GlobalProperties.DataTables("技术文件更改单生成器_Table1").Save()

        GlobalProperties.Forms("技术文件更改单生成器").Close()
        GlobalProperties.Forms("技术文件更改单查询窗口").Show(Int32.MaxValue, Int32.MaxValue)

    End Sub

End Module
