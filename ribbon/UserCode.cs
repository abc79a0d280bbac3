/*
 * Handles ribbon, context-menu and idle events of a table application; most handlers pass straight
 * to one built-in Syscmd command for rows, columns, sorting, editing or the project. Form-opening
 * handlers compare the current user's name, and for some modules the user's group, against fixed
 * strings before calling Show on a named form; otherwise they show a message box and stop. An idle
 * handler caches the quick-access Undo and Redo buttons in two static fields and keeps their
 * Enabled state matching the current table's CanUndo and CanRedo. Selection and table-change
 * handlers set the global variables SysUpdateAggregate and SysUpdatePrintInfo.
 */
using System;
using Foxtable;
using Foxtable.RibbonMenu;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System.Windows.Forms;
[StandardModule()]
[OptionText()]
public sealed class UserCode
{
	/// <summary>
	/// Null until the first idle call that finds a current table; after that both buttons are
	/// reused on every call instead of being looked up again.
	/// </summary>
	private static Foxtable.RibbonMenu.Button undoButton;
	private static Foxtable.RibbonMenu.Button redoButton;

	/// <summary>
	/// Several handlers below run the same command (three call AddNew, two call Insert, and so on),
	/// so changing what one command does means changing every handler that runs it.
	/// </summary>
	public static void Click_6bcbd410( ContextCommandEventArgs e)
	{
		Syscmd.Row.AddNew();
	}
	
	public static void Click_9cf6e8a6( ContextCommandEventArgs e)
	{
		Syscmd.Row.AddNew();
	}
	
	public static void Click_c6ed9ac5( ContextCommandEventArgs e)
	{
		Syscmd.Row.AddNew();
	}
	
	public static void Click_b727caeb( ContextCommandEventArgs e)
	{
		Syscmd.Row.Insert();
	}
	
	public static void Click_2d036658( ContextCommandEventArgs e)
	{
		Syscmd.Row.Insert();
	}
	
	public static void Click_0b9b951d( ContextCommandEventArgs e)
	{
		Syscmd.Row.Delete();
	}
	
	public static void Click_3294e17a( ContextCommandEventArgs e)
	{
		Syscmd.Row.Delete();
	}
	
	public static void Click_5053ac24( ContextCommandEventArgs e)
	{
		Syscmd.Column.MoveLeft();
	}
	
	public static void Click_14b356ad( ContextCommandEventArgs e)
	{
		Syscmd.Column.MoveRight();
	}
	
	public static void Click_c29fb6de( ContextCommandEventArgs e)
	{
		Syscmd.Column.MoveLeft();
	}
	
	public static void Click_8b64d91e( ContextCommandEventArgs e)
	{
		Syscmd.Column.MoveRight();
	}
	
	public static void Click_2c753ba2( ContextCommandEventArgs e)
	{
		Syscmd.Sort.UnSort();
	}
	
	public static void Click_7dabadc4( ContextCommandEventArgs e)
	{
		Syscmd.Column.UnHide();
	}
	
	public static void Click_a6c2ea43( ContextCommandEventArgs e)
	{
		Syscmd.Column.UnHide();
	}
	
	public static void Click_17fbfc98( ContextCommandEventArgs e)
	{
		Syscmd.Column.Freeze();
	}
	
	public static void Click_deb3cc2d( ContextCommandEventArgs e)
	{
		Syscmd.Column.UnFreeze();
	}
	
	public static void Click_70ea5108( ContextCommandEventArgs e)
	{
		Syscmd.Column.Width();
	}
	
	public static void Click_ed569eb7( ContextCommandEventArgs e)
	{
		Syscmd.Row.Height();
	}
	
	public static void Click_fbbb4e90( ContextCommandEventArgs e)
	{
		Syscmd.Edit.Cut();
	}
	
	public static void Click_007f62f8( ContextCommandEventArgs e)
	{
		Syscmd.Edit.Copy();
	}
	
	public static void Click_91c95ede( ContextCommandEventArgs e)
	{
		Syscmd.Edit.Paste();
	}
	
	public static void Click_65e15666( ContextCommandEventArgs e)
	{
		Syscmd.Row.MoveUp();
	}
	
	public static void Click_3b19a0cc( ContextCommandEventArgs e)
	{
		Syscmd.Row.MoveUp();
	}
	
	public static void Click_4daaaef4( ContextCommandEventArgs e)
	{
		Syscmd.Row.MoveDown();
	}
	
	public static void Click_b2e25006( ContextCommandEventArgs e)
	{
		Syscmd.Sort.Descending();
	}
	
	public static void Click_b84fd20d( ContextCommandEventArgs e)
	{
		Syscmd.Row.MoveDown();
	}
	
	public static void Click_f24784c3( ContextCommandEventArgs e)
	{
		Syscmd.Sort.Ascending();
	}
	
	public static void Click_96878e66( ContextCommandEventArgs e)
	{
		Syscmd.Sort.Ascending();
	}
	
	public static void Click_1d416219( ContextCommandEventArgs e)
	{
		Syscmd.Sort.Descending();
	}
	
	public static void Click_d8adb4f4( ContextCommandEventArgs e)
	{
		Syscmd.Table.DockSetting();
	}
	
	public static void Click_b997a664(  RibbonButtonEventArgs e)
	{
		// The first two branches are empty only so the privileged names, or one further specific
		// user name, fall through to Show; CompareString with true compares as text, so a name
		// differing only in letter case still matches.
		if ((Operators.CompareString(GlobalProperties.User.Name, "开发者", true) == 0 ) || (Operators.CompareString(GlobalProperties.User.Name, "管理员", true) == 0))
		{
		}
		
		//判断是否为指定用户
		else if (Operators.CompareString(GlobalProperties.User.Name, "张小明", true) == 0)
		{
		}
		
		else
		{
			// The return is what keeps the Show call below from running for a refused user;
			// without it the warning would appear and the form would open anyway.
			MessageBox.Show("你无权进入!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information);
			return;
		}
		GlobalProperties.Forms["机芯生产计划窗口"].Show(Int32.MaxValue, Int32.MaxValue);
	}
	
	public static void Click_faefd87f(  RibbonButtonEventArgs e)
	{
		Syscmd.Edit.Undo();
	}
	
	/// <summary>
	/// The button whose single click runs Undo runs Redo on a double click, so one button offers
	/// both directions; Click_c619b924 also runs Redo.
	/// </summary>
	public static void DoubleClick_faefd87f(  RibbonButtonEventArgs e)
	{
		Syscmd.Edit.Redo();
	}
	
	public static void Click_c619b924(  RibbonButtonEventArgs e)
	{
		Syscmd.Edit.Redo();
	}
	
	// 系统时间，每秒发生一次
	public static void SystemIdle_c38fdfa4()
	{
		//globalproperties用于声明表、窗体、变量等全局属性
		//globalproperties.form 窗体，例如GlobalProperties.Forms["窗体名"]
		//一个定时运行的程序或触发想运行的代码防到下面
		//以下代码检查当前表是否为空，若为空，则放弃后面的语句。
		if (GlobalProperties.CurrentTable == null)
		{
			// Without a current table there is no CanUndo or CanRedo to read, so the call ends and
			// the buttons keep whatever state they had.
			return ;
		}
		
		// The lookup runs only while undoButton is null, and both fields are filled together, so
		// redoButton is taken as set whenever undoButton is; the casts require both QAT items to
		// be RibbonMenu.Button objects.
		if (undoButton==null)
		{
			undoButton=(Foxtable.RibbonMenu.Button)GlobalProperties.QAT.Items["Undo"];//globalproperties.qat 快速访问工具栏其中items“XX”里是从软件窗口上面获得的属性名
			                                             //强制转换
			redoButton=(Foxtable.RibbonMenu.Button)GlobalProperties.QAT.Items["Redo"];
		}
		
		//若能作撤回，CanUndo（）撤销操作可用将撤销按钮的enabled属性设置为true
		if (GlobalProperties.CurrentTable.CanUndo)
		{
			// Enabled is written only when it actually changes, so a steady state causes no
			// property assignment on each idle call.
			if (!( undoButton.Enabled))
			{
				undoButton.Enabled=true;
			}
			
		}
		
		//不能撤回,撤销操作不可用，将撤销按钮的enabled属性设置为false
		else if (undoButton.Enabled)
		{
			undoButton.Enabled=false;
		}
		
		// Redo is handled separately from Undo: for example, CanUndo false with CanRedo true
		// disables Undo and enables Redo on the same call.
		if (GlobalProperties.CurrentTable.CanRedo)
		{
			if (!( redoButton.Enabled))
			{
				redoButton.Enabled=true;
			}
			
		}
		
		else if (redoButton.Enabled)
		{
			redoButton.Enabled=false;
		}
		
	}
	
	public static void Click_d6d0e674(  RibbonButtonEventArgs e)
	{
		Syscmd.Project.Exit();
	}
	
	public static void Click_9fbb8f1b(  RibbonButtonEventArgs e)
	{
		Syscmd.Project.Save();
	}
	
	/// <summary>
	/// Runs the application menu's Save entry through PerformClick, so this button triggers
	/// whatever that entry's handler does instead of calling Syscmd.Project.Save directly.
	/// </summary>
	public static void Click_679eb161(  RibbonButtonEventArgs e)
	{
		((Foxtable.RibbonMenu.Button)GlobalProperties.ApplicationMenu.LeftItems["Save"]).PerformClick();
	}
	
	public static void Click_00a003a1(  RibbonButtonEventArgs e)
	{
		Syscmd.Project.Update();
	}
	
	public static void Click_2ca975f1( ContextCommandEventArgs e)
	{
		Syscmd.Column.Hide();
	}
	
	public static void Click_f48a161d( ContextCommandEventArgs e)
	{
		Syscmd.Column.Hide();
	}
	
	/// <summary>
	/// Switching tables only raises the flag; no print information is computed here.
	/// </summary>
	public static void CurrentTableChanged_c38fdfa4()
	{
		//声明更新打印信息这个变量。
		GlobalProperties.Vars.set_Var("SysUpdatePrintInfo", true);
	}

	//表单事件 显示表单
	//窗体点击按钮，打开主板可选功能维护
	public static void Click_1bb49d52(RibbonButtonEventArgs e)
	{
		// 开发者、管理员可以看到
		if ((Operators.CompareString(GlobalProperties.User.Name, "开发者", true) == 0) || (Operators.CompareString(GlobalProperties.User.Name, "管理员", true) == 0))
		{
		   // Only the two privileged names reach this Show; no group and no other name is admitted
		   // for this form.
		   GlobalProperties.Forms["主板可选功能维护"].Show(Int32.MaxValue, Int32.MaxValue);
		}
		
		else
		{
			 MessageBox.Show("你无权进入!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information);
		}
	}
	
	//窗体点击按钮，打开结构清单维护
	public static void Click_1e2dc5f8(RibbonButtonEventArgs e)
	{
		// 开发者、管理员可以看到
		if ((Operators.CompareString(GlobalProperties.User.Name, "开发者", true) == 0) || (Operators.CompareString(GlobalProperties.User.Name, "管理员", true) == 0))
		{
			GlobalProperties.Forms["结构清单维护"].Show(Int32.MaxValue, Int32.MaxValue);
		}
		
		else
		{
			 MessageBox.Show("你无权进入!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information);
		}
	}
	
	//窗体点击按钮，打开主板基础清单维护
	public static void Click_dc811f06(RibbonButtonEventArgs e)
	{
		// 开发者、管理员可以看到
		if ((Operators.CompareString(GlobalProperties.User.Name, "开发者", true) == 0) || (Operators.CompareString(GlobalProperties.User.Name, "管理员", true) == 0))
		{
			GlobalProperties.Forms["主板基础清单维护"].Show(Int32.MaxValue, Int32.MaxValue);
		}
		
		else
		{
			 MessageBox.Show("你无权进入!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information);
		}
	}
	
	//窗体点击按钮，打开技术文件更改单生成器
	public static void Click_7a5a53e8(RibbonButtonEventArgs e)
	{
		
		
		// 开发者、管理员可以看到
		if ((Operators.CompareString(GlobalProperties.User.Name, "开发者", true) == 0) || (Operators.CompareString(GlobalProperties.User.Name, "管理员", true) == 0))
		{
		}
		
		//判断是否为技术部工程师
		else if (Operators.CompareString(GlobalProperties.User.Group, "技术部_工程师", true) == 0)
		{
		}
		
		else
		{
			MessageBox.Show("你无权新增技术文件更改单!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information);
			return;
		}
		// Reached by the privileged names or by any user whose Group matches the engineer group,
		// whatever their name; both comparisons ignore letter case.
		GlobalProperties.Forms["技术文件更改单生成器"].Show(Int32.MaxValue, Int32.MaxValue);
	}
	
	//窗体点击按钮，打开技术文件更改单列表显示窗口
	public static void Click_1636387a(RibbonButtonEventArgs e)
	{
		// No permission check: every user can open this list window, unlike the generator above.
		GlobalProperties.Forms["技术文件更改单列表显示窗口"].Show(Int32.MaxValue, Int32.MaxValue);
	}
	
	//窗体点击按钮，打开清单生成
	public static void Click_1f33d2c8(RibbonButtonEventArgs e)
	{
		
		// 开发者、管理员可以看到
		if ((Operators.CompareString(GlobalProperties.User.Name, "开发者", true) == 0) || (Operators.CompareString(GlobalProperties.User.Name, "管理员", true) == 0))
		{
		}
		
		//判断是否为技术部工程师
		else if (Operators.CompareString(GlobalProperties.User.Group, "技术部_工程师", true) == 0)
		{
		}
		
		else
		{
			MessageBox.Show("你无权新增清单!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information);
			return;
		}
		GlobalProperties.Forms["清单生成"].Show(Int32.MaxValue, Int32.MaxValue);
	}
	
	//窗体点击按钮，打开清单列表显示窗口
	public static void Click_2c43f34a(RibbonButtonEventArgs e)
	{
		// Open to all users, like the change-order list window.
		GlobalProperties.Forms["清单列表显示窗口"].Show(Int32.MaxValue, Int32.MaxValue);
	}
	
	//窗体点击按钮，打开清单成本计算器
	public static void Click_1dc66b66(RibbonButtonEventArgs e)
	{
		
		// 开发者、管理员可以看到
		if ((Operators.CompareString(GlobalProperties.User.Name, "开发者", true) == 0) || (Operators.CompareString(GlobalProperties.User.Name, "管理员", true) == 0))
		{
		}
		
		//判断是否为财务部人员
		else if (Operators.CompareString(GlobalProperties.User.Group, "财务部", true) == 0)
		{
		}
		
		else
		{
			MessageBox.Show("你无权进入此模块!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information);
			return;
		}
		// Follows the same three-way rule as the engineering forms but with the finance group; the
		// order cost calculator and the materials form below use the identical check.
		GlobalProperties.Forms["清单成本计算器"].Show(Int32.MaxValue, Int32.MaxValue);
	}
	
	//窗体点击按钮，打开订单成本计算器
	public static void Click_2708d31c(RibbonButtonEventArgs e)
	{
		
		// 开发者、管理员可以看到
		if ((Operators.CompareString(GlobalProperties.User.Name, "开发者", true) == 0) || (Operators.CompareString(GlobalProperties.User.Name, "管理员", true) == 0))
		{
		}
		
		//判断是否为财务部人员
		else if (Operators.CompareString(GlobalProperties.User.Group, "财务部", true) == 0)
		{
		}
		
		else
		{
			MessageBox.Show("你无权进入此模块!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information);
			return;
		}
		GlobalProperties.Forms["订单成本计算器"].Show(Int32.MaxValue, Int32.MaxValue);
	}
	
	//窗体点击按钮，打开物料
	public static void Click_1621d5ca(RibbonButtonEventArgs e)
	{
		
		// 开发者、管理员可以看到
		if ((Operators.CompareString(GlobalProperties.User.Name, "开发者", true) == 0) || (Operators.CompareString(GlobalProperties.User.Name, "管理员", true) == 0))
		{
		}
		
		//判断是否为财务部人员
		else if (Operators.CompareString(GlobalProperties.User.Group, "财务部", true) == 0)
		{
		}
		
		else
		{
			MessageBox.Show("你无权进入此模块!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information);
			return;
		}
		GlobalProperties.Forms["物料"].Show(Int32.MaxValue, Int32.MaxValue);
	}
	
	//窗体点击按钮，打开发料清单查询窗口
	public static void Click_9b4ce4cf(RibbonButtonEventArgs e)
	{
		GlobalProperties.Forms["发料清单查询窗口"].Show(Int32.MaxValue, Int32.MaxValue);
	}
	
	//选择区域改变时
	public static void AfterSelRangeChange_c38fdfa4(TableEventArgs e)
	{
		//该代码片段用于影响软回车状态栏中部的值
		Foxtable.RibbonMenu.StatusBar.Message3 = "";
		
		//globalproperties表示全局属性。变量不用声命，直接赋值使用。
		GlobalProperties.Vars.set_Var("SysUpdateAggregate", false);
		
		//判断当前表是否为空，或是改变的表名不等于现在要判断的表名（触发数据改变的表）
		if ((e.Table != GlobalProperties.CurrentTable) || (GlobalProperties.CurrentTable == null))
		{
			// The flag has already been reset to false, so events for a table that is not current,
			// or events with no current table, leave the aggregate unrequested.
			return ;
		}
		
		//把globalproperties里的表赋给ts
		Table ts = GlobalProperties.CurrentTable;
		
		//检查如果被选中的起始行等于结束行，且选中的起始列等于结束列，则退出过程
		if ((ts.TopRow == ts.BottomRow) && (ts.LeftCol == ts.RightCol))
		{
			// A single-cell selection also leaves the flag false: rows 3 to 3 with columns 2 to 2
			// stops here, while rows 3 to 5 in column 2 continues.
			return ;
		}
		
		//以下默认新变量
		int c2 = ts.RightCol;
		// Example: LeftCol 0 and RightCol 2 check only columns 1 and 2; if column 2 is not
		// numeric, the method returns with the flag still false.
		int col = ts.LeftCol;

		//遍历选中的各列，跳过小于1的列
		while (col <= c2)
		{
			if (col >= 1)
			{
				//IsNumeric()判断是否为数字。如果选中的任何一列不是数值列则退出过程。
				if (!(ts.Cols[col].IsNumeric()))
				{
					return ;
				}
			}
			
			col = (col + 1);
		}
		
		//选中的列都是数值列，需要更新汇总
		GlobalProperties.Vars.set_Var("SysUpdateAggregate", true);
	}
}
