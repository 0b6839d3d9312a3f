Public Class Smoke
    <Fact>
    Public Sub Works()
        Dim m = CreateObject("DeleteStaleEmails.CDeleteStaleEmails")
        Assert.Equal("No Error", CType(m, ElnetoInterfaceEngine.IModuleAPI).YSSendMessage("x"))
        Dim f As New Form
        f.Show()
        f.Close()
    End Sub
End Class
