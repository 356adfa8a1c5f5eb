' Stand-in for Excel (Microsoft.Office.Interop.Excel, Microsoft.Office.Core) and for the VSTO
' runtime's workbook and sheet bases (Microsoft.Office.Tools.Excel). Excel can't run here: a sheet
' keeps its cells' values, font colours and shapes in memory, and a host raises Startup.
Namespace Microsoft.Office.Core

    Public Enum RibbonControlSize
        RibbonControlSizeRegular
        RibbonControlSizeLarge
    End Enum

    Public Enum MsoAutoShapeType
        msoShapeRectangle = 1
    End Enum

End Namespace

Namespace Microsoft.Office.Interop.Excel

    Public Class Application
        Public ActiveSheet As Object
    End Class

    Public Class Worksheet
        Public ReadOnly Application As Application
        Public ReadOnly Shapes As New Shapes()
        Private ReadOnly Used As New SortedDictionary(Of (Integer, Integer), Range)

        Public Sub New(application As Application)
            Me.Application = application
        End Sub

        Public ReadOnly Property Cells(row As Integer, column As Integer) As Range
            Get
                If Not Used.ContainsKey((row, column)) Then Used((row, column)) = New Range With {.Row = row, .Column = column}
                Return Used((row, column))
            End Get
        End Property

        ''' <summary>
        ''' The cells that have been read or written, by row and then column.
        ''' </summary>
        Public ReadOnly Property UsedRange As IEnumerable(Of Range)
            Get
                Return Used.Values
            End Get
        End Property
    End Class

    Public Class Range
        Public Row, Column As Integer
        Public Value As Object
        Public ReadOnly Font As New Font()
    End Class

    Public Class Font
        Public Color As Object
    End Class

    Public Class Shape
        Public Left, Top, Width, Height, Rotation As Single
    End Class

    Public Class Shapes
        Inherits List(Of Shape)

        Public Function AddShape(type As Core.MsoAutoShapeType, left As Single, top As Single, width As Single, height As Single) As Shape
            AddShape = New Shape With {.Left = left, .Top = top, .Width = width, .Height = height}
            Add(AddShape)
        End Function
    End Class

End Namespace

Namespace Microsoft.Office.Tools.Excel

    Public Class Factory
        Public Function GetRibbonFactory() As Ribbon.RibbonFactory
            Return New Ribbon.RibbonFactory()
        End Function
    End Class

    ''' <summary>
    ''' The workbook or one of its sheets as the host sees it; the host raises Startup once it is open.
    ''' </summary>
    Public Class HostItem
        Public Event Startup As EventHandler
        Public Event Shutdown As EventHandler

        Public Sub RaiseStartup()
            RaiseEvent Startup(Me, EventArgs.Empty)
        End Sub
    End Class

    Public MustInherit Class WorkbookBase
        Inherits HostItem
        Public ReadOnly Application As Interop.Excel.Application

        Protected Sub New(application As Interop.Excel.Application)
            Me.Application = application
        End Sub

        ''' <summary>
        ''' Creates the workbook's ribbons; the host then raises their Load.
        ''' </summary>
        Public MustOverride Function CreateRibbonObjects() As Ribbon.RibbonCollectionBase
    End Class

    Public Class WorksheetBase
        Inherits HostItem
        Private ReadOnly Sheet As Interop.Excel.Worksheet

        Protected Sub New(sheet As Interop.Excel.Worksheet)
            Me.Sheet = sheet
        End Sub

        ''' <summary>
        ''' Makes this sheet the application's active sheet.
        ''' </summary>
        Public Sub [Select]()
            Sheet.Application.ActiveSheet = Sheet
        End Sub
    End Class

End Namespace
