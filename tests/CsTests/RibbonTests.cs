/*
 * Checks which ribbon forms each user name or group may open; a refusal shows a message box, whose
 * text Host's watcher records. ClickAll clicks every ribbon item and returns the names of forms
 * left open.
 */
using System.Linq;
using System.Windows.Forms;
using Foxtable;
using NUnit.Framework;

public class RibbonTests
{
    static string[] ClickAll()
    {
        // From the last: 清单生成's own row in 清单列表 is not dropped by the list window's load.
        foreach (var i in Project.MainWindow.Ribbon.Items.Cast<ToolStripItem>().Reverse()) i.PerformClick();
        return GlobalProperties.Forms.Values.Where(f => f.Opened).Select(f => f.Name).ToArray();
    }

    [Test]
    public void NamedUsersGetTheirForms()
    {
        Host.Open("管理员");
        // The administrator opens all twelve forms with no refusal.
        Assert.That(ClickAll(), Has.Length.EqualTo(12));
        Assert.That(Host.Messages, Is.Empty);
        Host.Open("张小明");
        Host.Ribbon("机芯生产计划窗口");
        Host.Ribbon("结构清单维护");
        Assert.That(GlobalProperties.Forms["机芯生产计划窗口"].Opened, Is.True);
        Assert.That(GlobalProperties.Forms["结构清单维护"].Opened, Is.False);
        Assert.That(Host.Messages, Is.EqualTo(new[] { "你无权进入!" }));
    }

    [Test]
    public void GroupsGetTheirForms()
    {
        Host.Open("张三", "技术部_工程师");
        Host.Ribbon("清单生成");
        Host.Ribbon("技术文件更改单生成器");
        Host.Open("李四", "财务部");
        Host.Ribbon("物料");
        Host.Ribbon("清单成本计算器");
        Host.Ribbon("订单成本计算器");
        Assert.That(Host.Messages, Is.Empty);
        Assert.That(GlobalProperties.Forms.Values.Where(f => f.Opened).Select(f => f.Name), Is.EquivalentTo(new[] { "物料", "清单成本计算器", "订单成本计算器" }));
    }

    [Test]
    public void OthersAreRefusedAllButTheLists()
    {
        Host.Open("张三", "销售部");
        // Only the three list windows open for this group, and each other ribbon item records one
        // refusal.
        Assert.That(ClickAll(), Is.EquivalentTo(new[] { "清单列表显示窗口", "技术文件更改单列表显示窗口", "发料清单查询窗口" }));
        Assert.That(Host.Messages, Is.EqualTo(new[] { "你无权进入!", "你无权进入此模块!", "你无权进入此模块!", "你无权进入此模块!",
            "你无权进入!", "你无权进入!", "你无权进入!", "你无权新增技术文件更改单!", "你无权新增清单!" }));
    }
}
