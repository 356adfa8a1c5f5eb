' Stand-in for the VSTO runtime's ribbon (Microsoft.Office.Tools.Ribbon). Excel can't run here, so
' nothing is drawn: the controls are kept in memory, and a host raises Load and clicks a button.
Namespace Microsoft.Office.Tools.Ribbon

    Public Enum RibbonControlIdType
        Custom
        Office
    End Enum

    ''' <summary>
    ''' Carries no data here, unlike VSTO, where these arguments expose the control that raised the
    ''' event; in this stub a handler can find the clicked button only through sender.
    ''' </summary>
    Public Class RibbonControlEventArgs
        Inherits EventArgs
    End Class

    Public Class RibbonUIEventArgs
        Inherits EventArgs
    End Class

    Public Class RibbonFactory
        Public Function CreateRibbonTab() As RibbonTab
            Return New RibbonTab()
        End Function

        Public Function CreateRibbonGroup() As RibbonGroup
            Return New RibbonGroup()
        End Function

        Public Function CreateRibbonButton() As RibbonButton
            Return New RibbonButton()
        End Function
    End Class

    Public MustInherit Class RibbonBase
        Inherits System.ComponentModel.Component
        Public ReadOnly Factory As RibbonFactory
        Public ReadOnly Tabs As New List(Of RibbonTab)
        Public Name, RibbonType As String
        Public Event Load(sender As Object, e As RibbonUIEventArgs)

        Protected Sub New(factory As RibbonFactory)
            Me.Factory = factory
        End Sub

        Public Sub RaiseLoad()
            RaiseEvent Load(Me, New RibbonUIEventArgs())
        End Sub
    End Class

    Public Class RibbonCollectionBase
        Inherits List(Of RibbonBase)

        Public Function GetRibbon(Of T As RibbonBase)() As T
            Return OfType(Of T)().FirstOrDefault()
        End Function
    End Class

    ''' <summary>
    ''' The ribbon is not drawn, so the layout calls do nothing.
    ''' </summary>
    Public Class RibbonComponent
        Public Name, Label As String

        Public Sub SuspendLayout()
        End Sub

        Public Sub ResumeLayout(performLayout As Boolean)
        End Sub

        Public Sub PerformLayout()
        End Sub
    End Class

    Public Class RibbonControlId
        Public ControlIdType As RibbonControlIdType
    End Class

    Public Class RibbonTab
        Inherits RibbonComponent
        Public ReadOnly ControlId As New RibbonControlId()
        Public ReadOnly Groups As New List(Of RibbonGroup)
    End Class

    Public Class RibbonGroup
        Inherits RibbonComponent
        Public ReadOnly Items As New List(Of RibbonComponent)
    End Class

    Public Class RibbonButton
        Inherits RibbonComponent
        Public ControlSize As Core.RibbonControlSize
        Public Image As System.Drawing.Image
        Public ShowImage As Boolean
        Public Event Click(sender As Object, e As RibbonControlEventArgs)

        Public Sub PerformClick()
            RaiseEvent Click(Me, New RibbonControlEventArgs())
        End Sub
    End Class

End Namespace
