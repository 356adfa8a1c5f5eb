''' <summary>
''' Each test opens the workbook anew as the host does, and types and clicks through it.
''' </summary>
Public Class WorkbookTests
    Private ReadOnly Book As New Workbook()
    ''' <summary>
    ''' RGB puts red in the low byte, so this is 192; the font colour assertions compare against
    ''' that number.
    ''' </summary>
    Private ReadOnly Red As Integer = RGB(&HC0, 0, 0)

    Private Sub Run(ParamArray arguments As String())
        For Each argument In arguments
            Book.Run(argument)
        Next
    End Sub

    ''' <summary>
    ''' Reading through Cells creates the cell in the stub sheet if it is absent, so a read never
    ''' fails and an untouched cell gives Nothing.
    ''' </summary>
    Private Function Value(row As Integer, column As Integer) As Object
        Return Book.Sheet.Cells(row, column).Value
    End Function

    Private Function Colour(row As Integer, column As Integer) As Object
        Return Book.Sheet.Cells(row, column).Font.Color
    End Function

    <Fact>
    Public Sub OpeningTheWorkbookLoadsRibbon1()
        ' Single throws unless there is exactly one ribbon, tab and group, so this also checks
        ' those counts.
        Dim ribbonTab = Book.Ribbons.Single().Tabs.Single()
        Dim group = ribbonTab.Groups.Single()
        Assert.Equal("pelreZa", ribbonTab.Label)
        Assert.Equal("煉瓦積み", group.Label)
        Assert.Equal({"計算開始", "計算シートのリセット"}, group.Items.Select(Function(item) item.Label))
    End Sub

    <Fact>
    Public Sub CalculationStacksTheLevelsThatClear()
        Run("M11=10", "M10=30", "計算開始")
        Assert.Equal({10.0, 20.0}, {Value(21, 13), Value(20, 13)})
        Assert.Equal({"Cleared ", "Cleared "}, {Value(21, 14), Value(20, 14)})
        Assert.Null(Value(19, 14))
        ' Level 2 takes the second brick, level 3 the first.
        Dim bricks = Book.Sheet.Shapes
        ' Positions are Singles, so they are rounded to two places before comparing with Double
        ' literals.
        Assert.Equal({101.2, 238.11, 117.07, 198.43}, {bricks(1).Left, bricks(1).Top, bricks(0).Left, bricks(0).Top}.Select(Function(p) Math.Round(p, 2)))
    End Sub

    <Fact>
    Public Sub CalculationStopsAtTheFirstLevelThatFails()
        ' 60 fails the first level, so N20 stays empty and nothing above it is calculated.
        Run("M11=60", "M10=10", "計算開始")
        Assert.Equal({"NG ", "積み上げた煉瓦の重心が50mmを超えました。"}, {Value(21, 14), Value(21, 15)})
        Assert.Equal({Red, Red}, {Colour(21, 14), Colour(21, 15)})
        Assert.Equal(90.0F, Book.Sheet.Shapes(1).Rotation)
        Assert.Null(Value(20, 14))

        ' The workbook is not reset here, so this checks that a new run overwrites row 21 and
        ' empties its old message.
        Run("M11=50", "M10=100", "計算開始")
        Assert.Equal({"Cleared ", Nothing}, {Value(21, 14), Value(21, 15)})
        Assert.Equal({75.0, "NG ", "煉瓦群の重心が50mmを超えました。"}, {Value(20, 13), Value(20, 14), Value(20, 15)})
    End Sub

    <Fact>
    Public Sub InputThatIsNotANumberOrBelowZeroIsMarked()
        Run("M11=abc", "M10=-5", "計算開始")
        ' The expected messages start with a full-width space, which must match exactly.
        Assert.Equal({"NG ", "　数値を入力して下さい。"}, {Value(11, 14), Value(11, 15)})
        Assert.Equal({"NG ", "　入力値  >= 0として下さい。"}, {Value(10, 14), Value(10, 15)})
        Assert.Equal({Red, Red, Red}, {Colour(10, 13), Colour(10, 14), Colour(10, 15)})
        ' Marked levels are still calculated.
        Assert.Equal({"Cleared ", "Cleared "}, {Value(21, 14), Value(20, 14)})
    End Sub

    <Fact>
    Public Sub ResetEmptiesTheMarksAndResultsAndPutsTheBricksBack()
        Run("M11=abc", "M10=60", "計算開始", "計算シートのリセット")
        ' Rows 12 to 16 are not checked; rows 7 to 11 lose only their marks, and rows 17 to 21
        ' lose their results as well.
        For row = 7 To 21
            If row < 12 Then Assert.Equal({Nothing, Nothing}, {Value(row, 14), Value(row, 15)})
            If row > 16 Then Assert.Equal({Nothing, Nothing, Nothing}, {Value(row, 13), Value(row, 14), Value(row, 15)})
        Next
        ' The typed input survives the reset, while the colours go back to 0.
        Assert.Equal({"abc", 0, 0, 0}, {Value(11, 13), Colour(11, 13), Colour(11, 14), Colour(20, 15)})
        For Each brick In Book.Sheet.Shapes
            Assert.Equal({368.5, 0.0}, {Math.Round(brick.Left, 1), brick.Rotation})
        Next
        ' Shapes(4) requires at least five bricks, each with its own Top.
        Assert.Equal({377.01, 218.27}, {Math.Round(Book.Sheet.Shapes(0).Top, 2), Math.Round(Book.Sheet.Shapes(4).Top, 2)})
    End Sub
End Class
