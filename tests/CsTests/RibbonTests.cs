using Foxtable;
using NUnit.Framework;

public class RibbonTests
{
    [Test]
    public void MaterialsRefusedOutsideAllowedUsers()
    {
        Host.Open("张三", "技术部_工程师");
        Host.Ribbon("物料");
        Assert.That(Host.Messages, Is.EqualTo(new[] { "你无权进入此模块!" }));
        Assert.That(GlobalProperties.Forms["物料"].Opened, Is.False);
    }
}
