' Event handlers for list-creation forms. They read controls by name from the form passed in the
' event argument. The click handler finalizes the current row of 清单列表: it locks and saves the row,
' then closes 清单生成. It asks for confirmation when only one of the two process list numbers is
' filled, and refuses when neither is. The other handlers only show a prompt when required fields
' are empty and change no data.
Option Compare Text
Imports Foxtable
Imports Foxtable.Command
Imports System
Imports System.Windows.Forms
Imports Foxtable.Web
Imports Foxtable.Web.UI
Imports System.Data
Imports System.Data.SqlClient
Imports C1.C1Excel
Imports Foxtable.WinForm
Imports C1.C1Report
Imports Foxtable.Util
Imports System.Math
Imports Foxtable.Compress
Imports C1.Framework.ComponentModel.Serialization
Imports Foxtable.Cache
Imports DataRow = Foxtable.DataRow

Partial Public Module UserCode


    Sub Click_50242144(ByVal e As Foxtable.ControlEventArgs)

        ' Branches by which list numbers are empty. Previous missing but next present asks before
        ' finalizing; the mirror case asks too; both missing stops; both present finalizes
        ' silently.
        If e.Form.Controls("前工序清单编号").Value Is Nothing And Not e.Form.Controls("后工序清单编号").Value Is Nothing Then
            Dim answer As DialogResult
            answer = MessageBox.Show("前工序清单没有建立,确定已完成清单创建?", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Question)

            If answer = DialogResult.Yes Then
                ' Lock and save happen only on Yes; answering No leaves the row untouched and the
                ' form open.
                Tables("清单列表").Current.Locked = True
                Tables("清单列表").Current.Save()

                Forms("清单生成").Close()
            End If

        ElseIf Not e.Form.Controls("前工序清单编号").Value Is Nothing And e.Form.Controls("后工序清单编号").Value Is Nothing Then

            Dim answer As DialogResult
            answer = MessageBox.Show("后工序清单没有建立,确定已完成清单创建?", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Question)

            If answer = DialogResult.Yes Then
                Tables("清单列表").Current.Locked = True
                Tables("清单列表").Current.Save()

                Forms("清单生成").Close()
            End If


        ElseIf e.Form.Controls("前工序清单编号").Value Is Nothing And e.Form.Controls("后工序清单编号").Value Is Nothing Then
            ' Nothing is locked or saved here, so the user can keep working in the open form.
            MessageBox.Show("请先创建清单", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)

        Else
            ' Both numbers exist, so the row is finalized without a prompt.
            Tables("清单列表").Current.Locked = True
            Tables("清单列表").Current.Save()

            Forms("清单生成").Close()
        End If

    End Sub

    Sub MouseDown_534b6796(ByVal e As ControlMouseEventArgs)

        Dim combo1 As WinForm.ComboBox = e.Form.Controls("型号")
        Dim txtListNo As WinForm.TextBox = e.Form.Controls("清单编号")
        Dim txtFuncDesc As WinForm.TextBox = e.Form.Controls("功能描述")

        ' OrElse means the description is checked only when model and list number are present;
        ' both branches show the same text, so any empty field gives one message.
        If combo1.Value Is Nothing OrElse txtListNo.Value Is Nothing Then
            MessageBox.Show("请先输入完整清单信息", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
        ElseIf txtFuncDesc.Value Is Nothing Then
            MessageBox.Show("请先输入完整清单信息", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

    End Sub
    ''' <summary>
    ''' Runs the same checks as the mouse-down handler below, but each time the 机型 selection
    ''' changes.
    ''' </summary>
    Sub SelectedIndexChanged_56f8226d(ByVal e As Foxtable.ControlEventArgs)

        Dim combo1 As WinForm.ComboBox = e.Form.Controls("机型")
        Dim txtListNo As WinForm.TextBox = e.Form.Controls("清单编号")

        Dim txtModelDesc As WinForm.TextBox = e.Form.Controls("机型描述")
        If combo1.Value Is Nothing OrElse txtListNo.Value Is Nothing Then
            MessageBox.Show("请先输入完整清单信息", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
        ElseIf txtModelDesc.Value Is Nothing Then
            MessageBox.Show("请先输入完整清单信息", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

    End Sub

    ''' <summary>
    ''' Only warns; it cancels nothing, so the click continues normally.
    ''' </summary>
    Sub MouseDown_56f8226d(ByVal e As ControlMouseEventArgs)

        Dim combo1 As WinForm.ComboBox = e.Form.Controls("机型")
        Dim txtListNo As WinForm.TextBox = e.Form.Controls("清单编号")

        Dim txtModelDesc As WinForm.TextBox = e.Form.Controls("机型描述")

        If combo1.Value Is Nothing OrElse txtListNo.Value Is Nothing Then
            MessageBox.Show("请先输入完整清单信息", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
        ElseIf txtModelDesc.Value Is Nothing Then
            MessageBox.Show("请先输入完整清单信息", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub


End Module
