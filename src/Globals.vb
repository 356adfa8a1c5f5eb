' The parts that the workbook's designer generates beside the project's files: the bases of the
' workbook and its sheets, the ribbon that the workbook creates, and Globals, which the workbook
' and its sheets fill as the host creates them.
Partial Class ThisWorkbook
    Inherits Microsoft.Office.Tools.Excel.WorkbookBase

    Public Sub New(factory As Microsoft.Office.Tools.Excel.Factory, application As Microsoft.Office.Interop.Excel.Application)
        MyBase.New(application)
        Globals.Factory = factory
        Globals.ThisWorkbook = Me
    End Sub

    Public Overrides Function CreateRibbonObjects() As Microsoft.Office.Tools.Ribbon.RibbonCollectionBase
        Globals.Ribbons = New ThisRibbonCollection From {New Ribbon1()}
        Return Globals.Ribbons
    End Function
End Class

Partial Class Sheet1
    Inherits Microsoft.Office.Tools.Excel.WorksheetBase

    Public Sub New(sheet As Microsoft.Office.Interop.Excel.Worksheet)
        MyBase.New(sheet)
        Globals.Sheet1 = Me
    End Sub
End Class

Public Class Sheet2
    Inherits Microsoft.Office.Tools.Excel.WorksheetBase

    Public Sub New(sheet As Microsoft.Office.Interop.Excel.Worksheet)
        MyBase.New(sheet)
        Globals.Sheet2 = Me
    End Sub
End Class

Partial Class ThisRibbonCollection
    Inherits Microsoft.Office.Tools.Ribbon.RibbonCollectionBase
End Class

Friend NotInheritable Class Globals
    Friend Shared Factory As Microsoft.Office.Tools.Excel.Factory
    Friend Shared ThisWorkbook As ThisWorkbook
    Friend Shared Sheet1 As Sheet1
    Friend Shared Sheet2 As Sheet2
    Friend Shared Ribbons As ThisRibbonCollection
End Class
