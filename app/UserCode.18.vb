' Handles two form events: checking the 前工序清单编号 radio option enables the 前工序清单编号 input and clears
' and disables the 订单号, 计划单号, 后工序清单编号 and 技术文件更改单号 inputs; the click handler saves the 机芯生产计划表
' table.
Option Compare Text

Imports Foxtable
Imports Microsoft.VisualBasic
Imports Foxtable.Util
Imports System.Security.Cryptography
Imports System.Math

Partial Public Module UserCode


    '用户单击单选前工序清单编号
    '----------------------------------------------------------------------------------------------------
    Public Sub CheckedChanged_9e1a46ca(ByVal e As Foxtable.ControlEventArgs)

        '请在此添加事件代码。如果需要将修改提交到数据库，请增加 e.Dt.Save() 或 e.Dt.AcceptChange() 方法

        If e.Form.Controls("单选前工序清单编号").checked = True Then

            ' Unchecking the option changes nothing, so these fields stay as set here until other
            ' code changes them.
            e.Form.Controls("前工序清单编号").Enabled = True

            ' Each field is cleared as well as disabled, so it cannot keep an old value the user
            ' can no longer edit.
            e.Form.Controls("订单号").value = Nothing
            e.Form.Controls("订单号").Enabled = False
            e.Form.Controls("计划单号").value = Nothing
            e.Form.Controls("计划单号").Enabled = False

            e.Form.Controls("后工序清单编号").value = Nothing
            e.Form.Controls("后工序清单编号").Enabled = False

            e.Form.Controls("技术文件更改单号").value = Nothing
            e.Form.Controls("技术文件更改单号").Enabled = False


        End If

    End Sub


    '用户单击单选自定义17
    '----------------------------------------------------------------------------------------------------

    Public Sub Click_a165e5af(ByVal e As Foxtable.ControlEventArgs)

        '请在此添加事件代码。如果需要将修改提交到数据库，请增加 e.Dt.Save() 或 e.Dt.AcceptChange() 方法
        GlobalProperties.DataTables("机芯生产计划表").Save()

    End Sub

End Module
