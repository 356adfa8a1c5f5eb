' Stand-in for Excel as the host of the workbook, with the VSTO runtime's part in opening it. It
' opens the workbook, types into Sheet1's cells and clicks the ribbon's buttons as its arguments say,
' then prints Sheet1's filled cells and shapes.
Public Class Workbook
    Public ReadOnly Application As New Excel.Application()
    Public ReadOnly Sheet As New Excel.Worksheet(Application)
    Public ReadOnly Ribbons As RibbonCollectionBase

    ''' <summary>
    ''' Opens the workbook: creates the project's workbook and sheets, raises their Startup, then has
    ''' the workbook create its ribbons and raises their Load.
    ''' </summary>
    Public Sub New()
        Dim book As New ThisWorkbook(New Factory(), Application)
        For Each item As HostItem In {book, New Sheet1(Sheet), New Sheet2(New Excel.Worksheet(Application))}
            item.RaiseStartup()
        Next
        Ribbons = book.CreateRibbonObjects()
        For Each ribbon In Ribbons
            ribbon.RaiseLoad()
        Next
    End Sub

    ''' <summary>
    ''' "M11=25" types into that cell of Sheet1 as Excel would: a number becomes a Double, other text
    ''' stays text, and nothing empties the cell. Any other argument clicks the button of that label.
    ''' </summary>
    Public Sub Run(argument As String)
        Dim typed = Text.RegularExpressions.Regex.Match(argument, "^([A-Z])(\d+)=(.*)$")
        If typed.Success Then
            Dim cell = Sheet.Cells(CInt(typed.Groups(2).Value), Asc(typed.Groups(1).Value) - 64)
            Dim text = typed.Groups(3).Value
            cell.Value = text
            If IsNumeric(text) Then cell.Value = CDbl(text)
            If text = "" Then cell.Value = Nothing
            Return
        End If
        Dim buttons = Ribbons.SelectMany(Function(r) r.Tabs).SelectMany(Function(t) t.Groups).SelectMany(Function(g) g.Items)
        Dim button = buttons.OfType(Of RibbonButton)().FirstOrDefault(Function(b) b.Label = argument)
        If button Is Nothing Then
            Console.WriteLine("No button is labelled " & argument)
        Else
            button.PerformClick()
        End If
    End Sub

    Public Shared Sub Main(arguments As String())
        Console.OutputEncoding = New Text.UTF8Encoding(False)
        Dim book As New Workbook()
        For Each ribbon In book.Ribbons
            For Each ribbonTab In ribbon.Tabs
                Console.WriteLine("tab " & ribbonTab.Label)
                For Each group In ribbonTab.Groups
                    Console.WriteLine("  group " & group.Label)
                    For Each item In group.Items
                        Console.WriteLine("    button " & item.Label)
                    Next
                Next
            Next
        Next
        For Each argument In arguments
            book.Run(argument)
        Next
        For Each cell In book.Sheet.UsedRange
            If cell.Value IsNot Nothing Then
                Console.WriteLine(Chr(64 + cell.Column) & cell.Row & " = " & cell.Value & If(Val(cell.Font.Color) <> 0, "  (coloured)", ""))
            End If
        Next
        For Each shape In book.Sheet.Shapes
            Console.WriteLine($"shape Left {shape.Left}, Top {shape.Top}, Rotation {shape.Rotation}")
        Next
    End Sub
End Class
