''' <summary>
''' Each test opens the workbook anew as the host does, and types and clicks through it.
''' </summary>
Public Class WorkbookTests
    Private ReadOnly Book As New Workbook()

    <Fact>
    Public Sub OpeningTheWorkbookLoadsRibbon1()
        Dim ribbonTab = Book.Ribbons.Single().Tabs.Single()
        Dim group = ribbonTab.Groups.Single()
        Assert.Equal("pelreZa", ribbonTab.Label)
        Assert.Equal("煉瓦積み", group.Label)
        Assert.Equal({"計算開始", "計算シートのリセット"}, group.Items.Select(Function(item) item.Label))
    End Sub
End Class
