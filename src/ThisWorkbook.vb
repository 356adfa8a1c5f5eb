''' <summary>
''' Handles the workbook's Startup and Shutdown events; both handlers are empty.
''' </summary>
Public Class ThisWorkbook

    Private Sub ThisWorkbook_Startup() Handles Me.Startup

    End Sub

    Private Sub ThisWorkbook_Shutdown() Handles Me.Shutdown

    End Sub

End Class
