Public Class StartTests
    <Test>
    Public Sub MaterialsRefusedOutsideAllowedUsers()
        Open("张三", "技术部_工程师")
        Ribbon("物料")
        Assert.That(Messages, [Is].EqualTo({"你无权进入此模块!"}))
        Assert.That(Forms("物料").Opened, [Is].False)
    End Sub
End Class
