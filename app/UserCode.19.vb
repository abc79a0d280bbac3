' Builds a customer post-process material list from the structure list, using the choices made on
' the generator form. Rows from 结构清单 are first copied into the scratch table 后工序临时结果. For each
' chosen part, the one matching variant row is moved into 客户后工序清单 and its other variants are
' deleted from the scratch table. Everything left in the scratch table is then bulk-copied across.
' The copied rows are pruned or retagged by the presence, packaging and certification options, and
' fixed rows are appended for ticked extras. Finally the list is saved and the user is sent to the
' query form. Option Compare Text makes every = and Like string test below case-insensitive.
Option Compare Text
Imports Foxtable

Partial Public Module UserCode
'主代码中的用户代码起始(不要修改或删除本行文字)

'请将您的用户代码加在本行之后(不要修改或删除本行文字)

    Public Sub Click_a22faf44(ByVal e As Foxtable.ControlEventArgs)
        Dim 机型 As Foxtable.WinForm.ComboBox = e.Form.Controls("机型")
        Dim 清单编号 As Foxtable.WinForm.TextBox = e.Form.Controls("清单编号")
        Dim 机型描述 As Foxtable.WinForm.TextBox = e.Form.Controls("机型描述")
        ' Only these three header controls are checked for Nothing. Every other control read later
        ' is used as it is, and a part whose lookup finds no row is simply skipped rather than
        ' reported.
        If 机型.Value Is Nothing OrElse 清单编号.Value Is Nothing OrElse 机型描述.Value Is Nothing Then
            MessageBox.Show("请先输入完整清单信息", "提示", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
        Else
            ' Any answer other than Yes leaves all tables untouched, so the user can go back and
            ' finish the form.
            Dim 结果 As DialogResult = MessageBox.Show("确认选项没有遗漏?", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            If 结果 = DialogResult.Yes Then
                ' Empties the scratch table before refilling it, so rows from an earlier click
                ' cannot be picked again or bulk-copied twice.
                GlobalProperties.DataTables("后工序临时结果").DataRows.Clear(True)

                ' The Filler copies every 结构清单 row into the scratch table, column to column in the
                ' listed order. With ExcludeExistValue off, repeated rows are copied as they are
                ' rather than merged.
                Dim filler As New Filler
                filler.SourceTable = GlobalProperties.DataTables("结构清单")
                filler.SourceCols = "材料编码,材料名称,型号规格,单机量,说明,备注"
                filler.DataTable = GlobalProperties.DataTables("后工序临时结果")
                filler.DataCols = "材料编码,材料名称,型号规格,单机量,说明,备注"
                filler.ExcludeExistValue = False
                filler.Fill()

                ' Loading only rows whose _Identify is null keeps already saved lists out of
                ' memory. The deletes, Finds and Select below then work on the rows this handler
                ' adds before the Save at the end.
                GlobalProperties.DataTables("客户后工序清单").LoadFilter = "[_Identify] is null"
                GlobalProperties.DataTables("客户后工序清单").Load(True)
                ' Matches the front shell by material name and by a spec built as model + "(" +
                ' paint + ")". For example, model A1 with paint 黑 gives the spec A1(黑). The
                ' control values are pasted straight into the filter text. Find with an empty sort
                ' and index 0 returns the first match, or Nothing.
                Dim 前壳行 As Foxtable.DataRow = GlobalProperties.DataTables("后工序临时结果").Find("[材料名称] = '" & e.Form.Controls("前壳用料").Value & "' And [型号规格] = '" & e.Form.Controls("前壳型号").Value & "(" & e.Form.Controls("前壳喷漆").Value & ")" & "'", "", 0)
                ' When no row matches, nothing is copied and none of the front-shell variants is
                ' deleted. All of them then reach the customer list through the bulk fill.
                If 前壳行 Is Nothing Then

                Else
                    ' The copy below reads through Current, so the scratch table's position is
                    ' moved onto the found row first. FindRow gives that row's index in the table
                    ' view.
                    GlobalProperties.Tables("后工序临时结果").Position = GlobalProperties.Tables("后工序临时结果").FindRow(前壳行)
                    ' AddNew makes the new customer row Current. The six assignments that follow
                    ' copy the same six columns the Fillers use.
                    GlobalProperties.Tables("客户后工序清单").AddNew()
                    GlobalProperties.Tables("客户后工序清单").Current("材料编码") = GlobalProperties.Tables("后工序临时结果").Current("材料编码")
                    GlobalProperties.Tables("客户后工序清单").Current("材料名称") = GlobalProperties.Tables("后工序临时结果").Current("材料名称")
                    GlobalProperties.Tables("客户后工序清单").Current("型号规格") = GlobalProperties.Tables("后工序临时结果").Current("型号规格")
                    GlobalProperties.Tables("客户后工序清单").Current("单机量") = GlobalProperties.Tables("后工序临时结果").Current("单机量")
                    GlobalProperties.Tables("客户后工序清单").Current("说明") = GlobalProperties.Tables("后工序临时结果").Current("说明")
                    GlobalProperties.Tables("客户后工序清单").Current("备注") = GlobalProperties.Tables("后工序临时结果").Current("备注")

                    ' Deletes every front-shell material variant, the chosen one included, since
                    ' it has already been copied. This stops the bulk fill from adding the
                    ' unchosen grades as extra parts.
                    GlobalProperties.DataTables("后工序临时结果").DeleteFor("[材料名称] = '前壳全旧料'")
                    GlobalProperties.DataTables("后工序临时结果").DeleteFor("[材料名称] = '前壳25%新料'")
                    GlobalProperties.DataTables("后工序临时结果").DeleteFor("[材料名称] = '前壳50%新料'")
                    GlobalProperties.DataTables("后工序临时结果").DeleteFor("[材料名称] = '前壳75%新料'")
                    GlobalProperties.DataTables("后工序临时结果").DeleteFor("[材料名称] = '前壳全新料'")

                End If
                ' The back-shell spec is model + "(" + color + ")" with the terminal text appended
                ' straight after the parenthesis, with no separator. For example, B2, 灰 and 下九孔
                ' give B2(灰)下九孔.
                Dim 后壳行 As Foxtable.DataRow = GlobalProperties.DataTables("后工序临时结果").Find("[材料名称] = '" & e.Form.Controls("后壳用料").Value & "' And [型号规格] = '" & e.Form.Controls("后壳型号").Value & "(" & e.Form.Controls("后壳颜色").Value & ")" & e.Form.Controls("后壳端子").Value & "'", "", 0)
                If 后壳行 Is Nothing Then

                Else
                    GlobalProperties.Tables("后工序临时结果").Position = GlobalProperties.Tables("后工序临时结果").FindRow(后壳行)
                    GlobalProperties.Tables("客户后工序清单").AddNew()
                    GlobalProperties.Tables("客户后工序清单").Current("材料编码") = GlobalProperties.Tables("后工序临时结果").Current("材料编码")
                    GlobalProperties.Tables("客户后工序清单").Current("材料名称") = GlobalProperties.Tables("后工序临时结果").Current("材料名称")
                    GlobalProperties.Tables("客户后工序清单").Current("型号规格") = GlobalProperties.Tables("后工序临时结果").Current("型号规格")
                    GlobalProperties.Tables("客户后工序清单").Current("单机量") = GlobalProperties.Tables("后工序临时结果").Current("单机量")
                    GlobalProperties.Tables("客户后工序清单").Current("说明") = GlobalProperties.Tables("后工序临时结果").Current("说明")
                    GlobalProperties.Tables("客户后工序清单").Current("备注") = GlobalProperties.Tables("后工序临时结果").Current("备注")
                    ' Removes all three back-shell material variants from the scratch table, for
                    ' the same reason as the front-shell deletes.
                    GlobalProperties.DataTables("后工序临时结果").DeleteFor("[材料名称] = '后壳全旧料'")
                    GlobalProperties.DataTables("后工序临时结果").DeleteFor("[材料名称] = '后壳阻燃料'")
                    GlobalProperties.DataTables("后工序临时结果").DeleteFor("[材料名称] = '后壳PP料'")
                End If

                ' Power cord matching is a substring test rather than equality. Length, plug type
                ' and core are joined with single spaces and wrapped in *. For example, 1.5, X and
                ' Y give the pattern *1.5 X Y*, and the first spec that contains that text wins.
                Dim 电源线组件行 As Foxtable.DataRow = GlobalProperties.DataTables("后工序临时结果").Find("型号规格 Like '*" & e.Form.Controls("电源线长度").Value & " " & e.Form.Controls("电源线插头类型").Value & " " & e.Form.Controls("电源线线芯").Value & "*" & "'", "", 0)
                If 电源线组件行 Is Nothing Then

                Else
                    GlobalProperties.Tables("后工序临时结果").Position = GlobalProperties.Tables("后工序临时结果").FindRow(电源线组件行)
                    GlobalProperties.Tables("客户后工序清单").AddNew()
                    GlobalProperties.Tables("客户后工序清单").Current("材料编码") = GlobalProperties.Tables("后工序临时结果").Current("材料编码")
                    GlobalProperties.Tables("客户后工序清单").Current("材料名称") = GlobalProperties.Tables("后工序临时结果").Current("材料名称")
                    GlobalProperties.Tables("客户后工序清单").Current("型号规格") = GlobalProperties.Tables("后工序临时结果").Current("型号规格")
                    GlobalProperties.Tables("客户后工序清单").Current("单机量") = GlobalProperties.Tables("后工序临时结果").Current("单机量")
                    GlobalProperties.Tables("客户后工序清单").Current("说明") = GlobalProperties.Tables("后工序临时结果").Current("说明")
                    GlobalProperties.Tables("客户后工序清单").Current("备注") = GlobalProperties.Tables("后工序临时结果").Current("备注")
                    ' Every row whose name ends in 电源线组件 is dropped, so all cord assemblies other
                    ' than the copied one are kept out of the bulk fill.
                    GlobalProperties.DataTables("后工序临时结果").DeleteFor("材料名称 Like '*电源线组件'")
                End If

                ' From here each part is matched by an exact spec equal to its combo value. After
                ' copying, all scratch rows carrying that part's material name are deleted. If a
                ' spec matches a row with a different name, that row is still copied, but the
                ' delete targets the name below.
                Dim 排键行 As Foxtable.DataRow = GlobalProperties.DataTables("后工序临时结果").Find("[型号规格] = '" & e.Form.Controls("排键型号").Value & "'", "", 0)
                If 排键行 Is Nothing Then

                Else
                    GlobalProperties.Tables("后工序临时结果").Position = GlobalProperties.Tables("后工序临时结果").FindRow(排键行)
                    GlobalProperties.Tables("客户后工序清单").AddNew()
                    GlobalProperties.Tables("客户后工序清单").Current("材料编码") = GlobalProperties.Tables("后工序临时结果").Current("材料编码")
                    GlobalProperties.Tables("客户后工序清单").Current("材料名称") = GlobalProperties.Tables("后工序临时结果").Current("材料名称")
                    GlobalProperties.Tables("客户后工序清单").Current("型号规格") = GlobalProperties.Tables("后工序临时结果").Current("型号规格")
                    GlobalProperties.Tables("客户后工序清单").Current("单机量") = GlobalProperties.Tables("后工序临时结果").Current("单机量")
                    GlobalProperties.Tables("客户后工序清单").Current("说明") = GlobalProperties.Tables("后工序临时结果").Current("说明")
                    GlobalProperties.Tables("客户后工序清单").Current("备注") = GlobalProperties.Tables("后工序临时结果").Current("备注")
                    GlobalProperties.DataTables("后工序临时结果").DeleteFor("[材料名称] = '排键'")
                End If

                ' Same pattern for the switch button: exact spec match, copy, then drop every
                ' 电源开关按钮 row.
                Dim 按钮行 As Foxtable.DataRow = GlobalProperties.DataTables("后工序临时结果").Find("[型号规格] = '" & e.Form.Controls("按钮型号").Value & "'", "", 0)
                If 按钮行 Is Nothing Then

                Else
                    GlobalProperties.Tables("后工序临时结果").Position = GlobalProperties.Tables("后工序临时结果").FindRow(按钮行)
                    GlobalProperties.Tables("客户后工序清单").AddNew()
                    GlobalProperties.Tables("客户后工序清单").Current("材料编码") = GlobalProperties.Tables("后工序临时结果").Current("材料编码")
                    GlobalProperties.Tables("客户后工序清单").Current("材料名称") = GlobalProperties.Tables("后工序临时结果").Current("材料名称")
                    GlobalProperties.Tables("客户后工序清单").Current("型号规格") = GlobalProperties.Tables("后工序临时结果").Current("型号规格")
                    GlobalProperties.Tables("客户后工序清单").Current("单机量") = GlobalProperties.Tables("后工序临时结果").Current("单机量")
                    GlobalProperties.Tables("客户后工序清单").Current("说明") = GlobalProperties.Tables("后工序临时结果").Current("说明")
                    GlobalProperties.Tables("客户后工序清单").Current("备注") = GlobalProperties.Tables("后工序临时结果").Current("备注")
                    GlobalProperties.DataTables("后工序临时结果").DeleteFor("[材料名称] = '电源开关按钮'")
                End If

                ' Same pattern for the AV board. Every row named AV板 is removed after the chosen
                ' one is copied.
                Dim AV板行 As Foxtable.DataRow = GlobalProperties.DataTables("后工序临时结果").Find("[型号规格] = '" & e.Form.Controls("AV板型号").Value & "'", "", 0)
                If AV板行 Is Nothing Then

                Else
                    GlobalProperties.Tables("后工序临时结果").Position = GlobalProperties.Tables("后工序临时结果").FindRow(AV板行)
                    GlobalProperties.Tables("客户后工序清单").AddNew()
                    GlobalProperties.Tables("客户后工序清单").Current("材料编码") = GlobalProperties.Tables("后工序临时结果").Current("材料编码")
                    GlobalProperties.Tables("客户后工序清单").Current("材料名称") = GlobalProperties.Tables("后工序临时结果").Current("材料名称")
                    GlobalProperties.Tables("客户后工序清单").Current("型号规格") = GlobalProperties.Tables("后工序临时结果").Current("型号规格")
                    GlobalProperties.Tables("客户后工序清单").Current("单机量") = GlobalProperties.Tables("后工序临时结果").Current("单机量")
                    GlobalProperties.Tables("客户后工序清单").Current("说明") = GlobalProperties.Tables("后工序临时结果").Current("说明")
                    GlobalProperties.Tables("客户后工序清单").Current("备注") = GlobalProperties.Tables("后工序临时结果").Current("备注")
                    GlobalProperties.DataTables("后工序临时结果").DeleteFor("[材料名称] = 'AV板'")
                End If

                ' Same pattern for the speaker. Unchosen 喇叭 rows are deleted so the bulk fill
                ' skips them.
                Dim 喇叭行 As Foxtable.DataRow = GlobalProperties.DataTables("后工序临时结果").Find("[型号规格] = '" & e.Form.Controls("喇叭型号").Value & "'", "", 0)
                If 喇叭行 Is Nothing Then

                Else
                    GlobalProperties.Tables("后工序临时结果").Position = GlobalProperties.Tables("后工序临时结果").FindRow(喇叭行)
                    GlobalProperties.Tables("客户后工序清单").AddNew()
                    GlobalProperties.Tables("客户后工序清单").Current("材料编码") = GlobalProperties.Tables("后工序临时结果").Current("材料编码")
                    GlobalProperties.Tables("客户后工序清单").Current("材料名称") = GlobalProperties.Tables("后工序临时结果").Current("材料名称")
                    GlobalProperties.Tables("客户后工序清单").Current("型号规格") = GlobalProperties.Tables("后工序临时结果").Current("型号规格")
                    GlobalProperties.Tables("客户后工序清单").Current("单机量") = GlobalProperties.Tables("后工序临时结果").Current("单机量")
                    GlobalProperties.Tables("客户后工序清单").Current("说明") = GlobalProperties.Tables("后工序临时结果").Current("说明")
                    GlobalProperties.Tables("客户后工序清单").Current("备注") = GlobalProperties.Tables("后工序临时结果").Current("备注")
                    GlobalProperties.DataTables("后工序临时结果").DeleteFor("[材料名称] = '喇叭'")
                End If

                ' Same pattern for the deflection yoke. This copied row is the one the double-pack
                ' branch later tags as 小包.
                Dim 偏转线行 As Foxtable.DataRow = GlobalProperties.DataTables("后工序临时结果").Find("[型号规格] = '" & e.Form.Controls("偏转线型号").Value & "'", "", 0)
                If 偏转线行 Is Nothing Then

                Else
                    GlobalProperties.Tables("后工序临时结果").Position = GlobalProperties.Tables("后工序临时结果").FindRow(偏转线行)
                    GlobalProperties.Tables("客户后工序清单").AddNew()
                    GlobalProperties.Tables("客户后工序清单").Current("材料编码") = GlobalProperties.Tables("后工序临时结果").Current("材料编码")
                    GlobalProperties.Tables("客户后工序清单").Current("材料名称") = GlobalProperties.Tables("后工序临时结果").Current("材料名称")
                    GlobalProperties.Tables("客户后工序清单").Current("型号规格") = GlobalProperties.Tables("后工序临时结果").Current("型号规格")
                    GlobalProperties.Tables("客户后工序清单").Current("单机量") = GlobalProperties.Tables("后工序临时结果").Current("单机量")
                    GlobalProperties.Tables("客户后工序清单").Current("说明") = GlobalProperties.Tables("后工序临时结果").Current("说明")
                    GlobalProperties.Tables("客户后工序清单").Current("备注") = GlobalProperties.Tables("后工序临时结果").Current("备注")
                    GlobalProperties.DataTables("后工序临时结果").DeleteFor("[材料名称] = '偏转线'")
                End If

                ' Same pattern for the tube support frame. This row is also retagged in the
                ' double-pack branch.
                Dim 显像管支撑架行 As Foxtable.DataRow = GlobalProperties.DataTables("后工序临时结果").Find("[型号规格] = '" & e.Form.Controls("显像管支撑架型号").Value & "'", "", 0)
                If 显像管支撑架行 Is Nothing Then

                Else
                    GlobalProperties.Tables("后工序临时结果").Position = GlobalProperties.Tables("后工序临时结果").FindRow(显像管支撑架行)
                    GlobalProperties.Tables("客户后工序清单").AddNew()
                    GlobalProperties.Tables("客户后工序清单").Current("材料编码") = GlobalProperties.Tables("后工序临时结果").Current("材料编码")
                    GlobalProperties.Tables("客户后工序清单").Current("材料名称") = GlobalProperties.Tables("后工序临时结果").Current("材料名称")
                    GlobalProperties.Tables("客户后工序清单").Current("型号规格") = GlobalProperties.Tables("后工序临时结果").Current("型号规格")
                    GlobalProperties.Tables("客户后工序清单").Current("单机量") = GlobalProperties.Tables("后工序临时结果").Current("单机量")
                    GlobalProperties.Tables("客户后工序清单").Current("说明") = GlobalProperties.Tables("后工序临时结果").Current("说明")
                    GlobalProperties.Tables("客户后工序清单").Current("备注") = GlobalProperties.Tables("后工序临时结果").Current("备注")
                    GlobalProperties.DataTables("后工序临时结果").DeleteFor("[材料名称] = '显像管支撑架'")
                End If

                ' Same pattern for the CRT bracket. Its combo value is tested again later for 六角
                ' to drop nut and washer rows.
                Dim CRT支架行 As Foxtable.DataRow = GlobalProperties.DataTables("后工序临时结果").Find("[型号规格] = '" & e.Form.Controls("CRT支架型号").Value & "'", "", 0)
                If CRT支架行 Is Nothing Then

                Else
                    GlobalProperties.Tables("后工序临时结果").Position = GlobalProperties.Tables("后工序临时结果").FindRow(CRT支架行)
                    GlobalProperties.Tables("客户后工序清单").AddNew()
                    GlobalProperties.Tables("客户后工序清单").Current("材料编码") = GlobalProperties.Tables("后工序临时结果").Current("材料编码")
                    GlobalProperties.Tables("客户后工序清单").Current("材料名称") = GlobalProperties.Tables("后工序临时结果").Current("材料名称")
                    GlobalProperties.Tables("客户后工序清单").Current("型号规格") = GlobalProperties.Tables("后工序临时结果").Current("型号规格")
                    GlobalProperties.Tables("客户后工序清单").Current("单机量") = GlobalProperties.Tables("后工序临时结果").Current("单机量")
                    GlobalProperties.Tables("客户后工序清单").Current("说明") = GlobalProperties.Tables("后工序临时结果").Current("说明")
                    GlobalProperties.Tables("客户后工序清单").Current("备注") = GlobalProperties.Tables("后工序临时结果").Current("备注")
                    GlobalProperties.DataTables("后工序临时结果").DeleteFor("[材料名称] = 'CRT支架'")
                End If

                ' Same pattern for the foam, the last of the chosen-variant parts.
                Dim 泡沫行 As Foxtable.DataRow = GlobalProperties.DataTables("后工序临时结果").Find("[型号规格] = '" & e.Form.Controls("泡沫型号").Value & "'", "", 0)
                If 泡沫行 Is Nothing Then

                Else
                    GlobalProperties.Tables("后工序临时结果").Position = GlobalProperties.Tables("后工序临时结果").FindRow(泡沫行)
                    GlobalProperties.Tables("客户后工序清单").AddNew()
                    GlobalProperties.Tables("客户后工序清单").Current("材料编码") = GlobalProperties.Tables("后工序临时结果").Current("材料编码")
                    GlobalProperties.Tables("客户后工序清单").Current("材料名称") = GlobalProperties.Tables("后工序临时结果").Current("材料名称")
                    GlobalProperties.Tables("客户后工序清单").Current("型号规格") = GlobalProperties.Tables("后工序临时结果").Current("型号规格")
                    GlobalProperties.Tables("客户后工序清单").Current("单机量") = GlobalProperties.Tables("后工序临时结果").Current("单机量")
                    GlobalProperties.Tables("客户后工序清单").Current("说明") = GlobalProperties.Tables("后工序临时结果").Current("说明")
                    GlobalProperties.Tables("客户后工序清单").Current("备注") = GlobalProperties.Tables("后工序临时结果").Current("备注")
                    GlobalProperties.DataTables("后工序临时结果").DeleteFor("[材料名称] = '泡沫'")
                End If

                ' Appends whatever is left in the scratch table to the customer list. The chosen
                ' variant rows therefore come first, followed by the shared parts and any variant
                ' whose lookup found nothing.
                Dim 汇总filler As New Filler
                汇总filler.SourceTable = GlobalProperties.DataTables("后工序临时结果")
                汇总filler.SourceCols = "材料编码,材料名称,型号规格,单机量,说明,备注"
                汇总filler.DataTable = GlobalProperties.DataTables("客户后工序清单")
                汇总filler.DataCols = "材料编码,材料名称,型号规格,单机量,说明,备注"
                汇总filler.ExcludeExistValue = False
                汇总filler.Fill()

                ' These flags run after the bulk fill, so they remove the part from the customer
                ' list itself. With Option Compare Text the test also matches any letter case,
                ' though 无 has none.
                If e.Form.Controls("有无高压环").Value = "无" Then
                    GlobalProperties.DataTables("客户后工序清单").DeleteFor("[材料名称] = '高压环'")
                End If
                If e.Form.Controls("有无导轨").Value = "无" Then
                    GlobalProperties.DataTables("客户后工序清单").DeleteFor("[材料名称] = '导轨'")
                End If
                If e.Form.Controls("有无纸筒").Value = "无" Then
                    GlobalProperties.DataTables("客户后工序清单").DeleteFor("[材料名称] = '纸筒'")
                End If

                ' A Like with * on both sides is a contains test. Any bracket model containing 六角
                ' drops every 螺母 and 铁介子 row, plus the rows described as CRT支架12.
                If (e.Form.Controls("CRT支架型号").Value Like "*六角*") Then
                    GlobalProperties.DataTables("客户后工序清单").DeleteFor("[材料名称] = '螺母'")
                    GlobalProperties.DataTables("客户后工序清单").DeleteFor("[材料名称] = '铁介子'")
                    GlobalProperties.DataTables("客户后工序清单").DeleteFor("[说明] = 'CRT支架12'")
                End If

                ' This is a prefix test: a terminal value beginning with 下九孔 qualifies. Only the
                ' first row described as 后AV gets its quantity set to 4; any further 后AV rows keep
                ' the quantity copied from the structure list.
                If (e.Form.Controls("后壳端子").Value Like "下九孔*") Then
                    Dim 后AV行 As Foxtable.DataRow = GlobalProperties.DataTables("客户后工序清单").Find("[说明] = '后AV'", "", 0)
                    If 后AV行 Is Nothing Then

                    Else
                        GlobalProperties.Tables("客户后工序清单").Position = GlobalProperties.Tables("客户后工序清单").FindRow(后AV行)
                        GlobalProperties.Tables("客户后工序清单").Current("单机量") = 4
                    End If
                End If

                ' Controls are read as radio buttons. The If chain below acts on the first one
                ' found checked, in this order.
                Dim 后壳裸装RadioButton As Foxtable.WinForm.RadioButton = e.Form.Controls("后壳裸装")
                Dim 后壳装箱RadioButton As Foxtable.WinForm.RadioButton = e.Form.Controls("后壳装箱")
                Dim 双包装RadioButton As Foxtable.WinForm.RadioButton = e.Form.Controls("双包")
                Dim 整机装RadioButton As Foxtable.WinForm.RadioButton = e.Form.Controls("整机")
                ' Loose back shell: removes the double-pack box, the box marked as unused for a
                ' loose shell, and the accessory bag.
                If 后壳裸装RadioButton.Checked Then
                    GlobalProperties.DataTables("客户后工序清单").DeleteFor("[说明] = '双包箱'")
                    GlobalProperties.DataTables("客户后工序清单").DeleteFor("[说明] = '散包箱/后壳裸装时不用'")
                    GlobalProperties.DataTables("客户后工序清单").DeleteFor("[材料名称] = '附件包装袋'")
                ElseIf 后壳装箱RadioButton.Checked Then
                    GlobalProperties.DataTables("客户后工序清单").DeleteFor("[说明] = '双包箱'")
                    GlobalProperties.DataTables("客户后工序清单").DeleteFor("[材料名称] = '附件包装袋'")
                ElseIf 双包装RadioButton.Checked Then
                    GlobalProperties.DataTables("客户后工序清单").DeleteFor("[说明] = '散包箱'")
                    GlobalProperties.DataTables("客户后工序清单").DeleteFor("[说明] = '散包箱/后壳裸装时不用'")
                    ' Setting Position and then writing through Current is how each found row is
                    ' edited. A missing part is skipped without error.
                    Dim 扎线行 As Foxtable.DataRow = GlobalProperties.DataTables("客户后工序清单").Find("[材料名称] = '扎线'", "", 0)
                    If 扎线行 Is Nothing Then

                    Else
                        GlobalProperties.Tables("客户后工序清单").Position = GlobalProperties.Tables("客户后工序清单").FindRow(扎线行)
                        GlobalProperties.Tables("客户后工序清单").Current("备注") = "小包"
                    End If
                    Dim 地线行 As Foxtable.DataRow = GlobalProperties.DataTables("客户后工序清单").Find("[材料名称] = '地线/防波线'", "", 0)
                    If 地线行 Is Nothing Then

                    Else
                        GlobalProperties.Tables("客户后工序清单").Position = GlobalProperties.Tables("客户后工序清单").FindRow(地线行)
                        GlobalProperties.Tables("客户后工序清单").Current("备注") = "小包"
                    End If
                    Dim 小包偏转线行 As Foxtable.DataRow = GlobalProperties.DataTables("客户后工序清单").Find("[材料名称] = '偏转线'", "", 0)
                    If 小包偏转线行 Is Nothing Then

                    Else
                        GlobalProperties.Tables("客户后工序清单").Position = GlobalProperties.Tables("客户后工序清单").FindRow(小包偏转线行)
                        GlobalProperties.Tables("客户后工序清单").Current("备注") = "小包"
                    End If
                    Dim 胶垫行 As Foxtable.DataRow = GlobalProperties.DataTables("客户后工序清单").Find("[材料名称] = '胶垫'", "", 0)
                    If 胶垫行 Is Nothing Then

                    Else
                        GlobalProperties.Tables("客户后工序清单").Position = GlobalProperties.Tables("客户后工序清单").FindRow(胶垫行)
                        GlobalProperties.Tables("客户后工序清单").Current("备注") = "小包"
                    End If
                    ' If the 六角 rule above already deleted the nuts and washers, these two lookups
                    ' find nothing and are skipped.
                    Dim 螺母行 As Foxtable.DataRow = GlobalProperties.DataTables("客户后工序清单").Find("[材料名称] = '螺母'", "", 0)
                    If 螺母行 Is Nothing Then

                    Else
                        GlobalProperties.Tables("客户后工序清单").Position = GlobalProperties.Tables("客户后工序清单").FindRow(螺母行)
                        GlobalProperties.Tables("客户后工序清单").Current("备注") = "小包"
                    End If
                    Dim 铁介子行 As Foxtable.DataRow = GlobalProperties.DataTables("客户后工序清单").Find("[材料名称] = '铁介子'", "", 0)
                    If 铁介子行 Is Nothing Then

                    Else
                        GlobalProperties.Tables("客户后工序清单").Position = GlobalProperties.Tables("客户后工序清单").FindRow(铁介子行)
                        GlobalProperties.Tables("客户后工序清单").Current("备注") = "小包"
                    End If
                    Dim 高压环行 As Foxtable.DataRow = GlobalProperties.DataTables("客户后工序清单").Find("[材料名称] = '高压环'", "", 0)
                    If 高压环行 Is Nothing Then

                    Else
                        GlobalProperties.Tables("客户后工序清单").Position = GlobalProperties.Tables("客户后工序清单").FindRow(高压环行)
                        GlobalProperties.Tables("客户后工序清单").Current("备注") = "小包"
                    End If
                    Dim 小包显像管支撑架行 As Foxtable.DataRow = GlobalProperties.DataTables("客户后工序清单").Find("[材料名称] = '显像管支撑架'", "", 0)
                    If 小包显像管支撑架行 Is Nothing Then

                    Else
                        GlobalProperties.Tables("客户后工序清单").Position = GlobalProperties.Tables("客户后工序清单").FindRow(小包显像管支撑架行)
                        GlobalProperties.Tables("客户后工序清单").Current("备注") = "小包"
                    End If
                    ' Tags the first row whose spec contains 六角, whatever its material name.
                    Dim 含六角的行 As Foxtable.DataRow = GlobalProperties.DataTables("客户后工序清单").Find("[型号规格] Like '*六角*'", "", 0)
                    If 含六角的行 Is Nothing Then

                    Else
                        GlobalProperties.Tables("客户后工序清单").Position = GlobalProperties.Tables("客户后工序清单").FindRow(含六角的行)
                        GlobalProperties.Tables("客户后工序清单").Current("备注") = "小包"
                    End If
                    ' Unlike the single-row lookups above, Select returns every screw row whose
                    ' remark is 散包. The loop relabels all of them.
                    Dim 螺钉 As List(Of Foxtable.DataRow) = GlobalProperties.DataTables("客户后工序清单").Select("材料名称 = '螺钉' And 备注 = '散包'")
                    If 螺钉.Count > 0 Then
                        For Each row As Foxtable.DataRow In 螺钉

                            row("备注") = "小包"
                        Next
                    End If

                Else
                    GlobalProperties.DataTables("客户后工序清单").DeleteFor("[说明] = '散包箱'")
                    GlobalProperties.DataTables("客户后工序清单").DeleteFor("[说明] = '双包箱'")
                    GlobalProperties.DataTables("客户后工序清单").DeleteFor("[说明] = '散包箱/后壳裸装时不用'")
                    GlobalProperties.DataTables("客户后工序清单").DeleteFor("[材料名称] = '附件包装袋'")
                    GlobalProperties.DataTables("客户后工序清单").DeleteFor("[材料名称] = '胶袋'")
                    GlobalProperties.DataTables("客户后工序清单").DeleteFor("[材料名称] = '珍珠棉'")
                End If

                ' With 3C ticked, the 说明 of the first cord-assembly row and the first 消磁线 row is
                ' overwritten with fixed approved-supplier text, replacing the value copied from
                ' the structure list.
                If e.Form.Controls("3C认证").Checked = True Then
                    Dim 认证电源线组件行 As Foxtable.DataRow = GlobalProperties.DataTables("客户后工序清单").Find("材料名称 Like '*电源线组件'", "", 0)
                    If 认证电源线组件行 Is Nothing Then
                    Else
                        GlobalProperties.Tables("客户后工序清单").Position = GlobalProperties.Tables("客户后工序清单").FindRow(认证电源线组件行)
                        GlobalProperties.Tables("客户后工序清单").Current("说明") = "线:宝兴/中永/昌琦/和兴,开关:阳康/金锚"
                    End If

                    Dim 消磁线行 As Foxtable.DataRow = GlobalProperties.DataTables("客户后工序清单").Find("[材料名称] = '消磁线'", "", 0)
                    If 消磁线行 Is Nothing Then
                    Else
                        GlobalProperties.Tables("客户后工序清单").Position = GlobalProperties.Tables("客户后工序清单").FindRow(消磁线行)
                        GlobalProperties.Tables("客户后工序清单").Current("说明") = "富达/升华/大兴邑"
                    End If
                End If

                ' The fixed extras are added after all the pruning, so packaging deletes cannot
                ' remove them. This row is the only extra that also fills in a spec and a remark.
                If e.Form.Controls("复选说明书胶袋").Checked = True Then
                    GlobalProperties.Tables("客户后工序清单").AddNew()
                    GlobalProperties.Tables("客户后工序清单").Current("材料编码") = "2.B.2.X00001B01"
                    GlobalProperties.Tables("客户后工序清单").Current("材料名称") = "说明书包装袋"
                    GlobalProperties.Tables("客户后工序清单").Current("型号规格") = "18*27+3cm 环保说明书包装袋(信封胶袋)"
                    GlobalProperties.Tables("客户后工序清单").Current("单机量") = 1
                    GlobalProperties.Tables("客户后工序清单").Current("备注") = "包装"
                End If

                ' Apart from the envelope bag, each extra sets only a code, a name and a quantity
                ' of 1. The codes are short prefixes, and 型号规格 and 说明 are left empty.
                If e.Form.Controls("复选彩箱").Checked = True Then
                    GlobalProperties.Tables("客户后工序清单").AddNew()
                    GlobalProperties.Tables("客户后工序清单").Current("材料编码") = "2.B.5."
                    GlobalProperties.Tables("客户后工序清单").Current("材料名称") = "彩箱"
                    GlobalProperties.Tables("客户后工序清单").Current("单机量") = 1
                End If

                If e.Form.Controls("复选遥控器").Checked = True Then
                    GlobalProperties.Tables("客户后工序清单").AddNew()
                    GlobalProperties.Tables("客户后工序清单").Current("材料编码") = "2.K."
                    GlobalProperties.Tables("客户后工序清单").Current("材料名称") = "遥控器"
                    GlobalProperties.Tables("客户后工序清单").Current("单机量") = 1
                End If
                If e.Form.Controls("复选说明书").Checked = True Then
                    GlobalProperties.Tables("客户后工序清单").AddNew()
                    GlobalProperties.Tables("客户后工序清单").Current("材料编码") = "2.W.2."
                    GlobalProperties.Tables("客户后工序清单").Current("材料名称") = "说明书"
                    GlobalProperties.Tables("客户后工序清单").Current("单机量") = 1
                End If
                If e.Form.Controls("复选商标").Checked = True Then
                    GlobalProperties.Tables("客户后工序清单").AddNew()
                    GlobalProperties.Tables("客户后工序清单").Current("材料编码") = "2.W.3."
                    GlobalProperties.Tables("客户后工序清单").Current("材料名称") = "商标"
                    GlobalProperties.Tables("客户后工序清单").Current("单机量") = 1
                End If
                If e.Form.Controls("复选后铭牌").Checked = True Then
                    GlobalProperties.Tables("客户后工序清单").AddNew()
                    GlobalProperties.Tables("客户后工序清单").Current("材料编码") = "2.W.4."
                    GlobalProperties.Tables("客户后工序清单").Current("材料名称") = "后铭牌"
                    GlobalProperties.Tables("客户后工序清单").Current("单机量") = 1
                End If
                If e.Form.Controls("复选保修卡").Checked = True Then
                    GlobalProperties.Tables("客户后工序清单").AddNew()
                    GlobalProperties.Tables("客户后工序清单").Current("材料编码") = "2.W.6."
                    GlobalProperties.Tables("客户后工序清单").Current("材料名称") = "保修卡"
                    GlobalProperties.Tables("客户后工序清单").Current("单机量") = 1
                End If
                If e.Form.Controls("复选合格证").Checked = True Then
                    GlobalProperties.Tables("客户后工序清单").AddNew()
                    GlobalProperties.Tables("客户后工序清单").Current("材料编码") = "2.W.7."
                    GlobalProperties.Tables("客户后工序清单").Current("材料名称") = "合格证"
                    GlobalProperties.Tables("客户后工序清单").Current("单机量") = 1
                End If
                ' Because this comes after the whole-machine branch deleted every 胶袋 row, ticking
                ' this box puts a single 胶袋 row back in.
                If e.Form.Controls("复选整机胶袋").Checked = True Then
                    GlobalProperties.Tables("客户后工序清单").AddNew()
                    GlobalProperties.Tables("客户后工序清单").Current("材料编码") = "2.B.3."
                    GlobalProperties.Tables("客户后工序清单").Current("材料名称") = "胶袋"
                    GlobalProperties.Tables("客户后工序清单").Current("单机量") = 1
                End If
                Dim 非按材料编码生成的数据 As List(Of Foxtable.DataRow) = GlobalProperties.DataTables("客户后工序清单").Select("物料编码" IsNot Nothing)
                ' Each returned row gets its list number from whichever 清单列表 row is current. That
                ' table must therefore be positioned on the intended list before the button is
                ' clicked.
                For Each row As Foxtable.DataRow In 非按材料编码生成的数据
                    row("清单编号") = GlobalProperties.Tables("清单列表").Current("后工序清单编号")
                Next

                ' Saves once, after all adds, deletes and edits. The generator form is then closed
                ' and the query form is opened.
                GlobalProperties.DataTables("客户后工序清单").Save()
                GlobalProperties.Forms("后工序清单生成器").Close()
                GlobalProperties.Forms("后工序清单查询修改").Show(Integer.MaxValue, Integer.MaxValue)
            End If
        End If
    End Sub

'请将您的用户代码加在本行之前(不要修改或删除本行文字)

'主代码中的用户代码结束(不要修改或删除本行文字)
End Module
