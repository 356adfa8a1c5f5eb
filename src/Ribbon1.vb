' Draws a brick-stacking exercise on Sheet1 and checks whether the stack stays up. Up to five
' horizontal offsets are read from column 13, from row 11 upward, and rectangle shapes are placed
' as bricks, one level per input. The start button first resets the sheet and the bricks, then
' reads the offsets into Xg. It then places the bricks one by one, checking each against the brick
' below and against the running mean offset, and animates a falling brick at the first failure.
' The shared fields nBrick, Xg, SXg and PictBrick carry state between these steps, so ResetSt must
' run before InCntl and CalBrick.
Imports System
Imports Microsoft.VisualBasic
Imports Microsoft.Office.Interop
Partial Public Class Ribbon1
    Inherits Microsoft.Office.Tools.Ribbon.RibbonBase
    ' ----------------------------------------------------------------
    '      煉瓦積み
    ' ----------------------------------------------------------------
    Private InBuff As String
    ''' <summary>
    ''' Count of input errors; IniSet sets it to 0 and OutCellErr adds one per marked row.
    ''' </summary>
    Private iErr As Integer
    ''' <summary>
    ''' Debug switch: the dump routines write to Sheet2 only while it is nonzero.
    ''' </summary>
    Private iBug As Integer
    ''' <summary>
    ''' Row of the input cell being read, 12 - i, so input 1 is row 11 and input 5 is row 7.
    ''' </summary>
    Private iRowCal As Integer
    ''' <summary>
    ''' Last row written on Sheet2 by the dump routines; IniSet sets it back to 0.
    ''' </summary>
    Private iRowDebug As Integer
    Private Const Pi As Double = 3.14159265358979
    Private Const SIrate As Double = 9.80665
    Private Const Dtpp As Single = 0.3527777 '//mm->Point; Point->mm:2.83465
    Private Const Eps As Double = 0.00001
    ''' <summary>
    ''' Units per millimetre: a brick height of 50 units is 14 mm, so dividing by Scale gives mm and
    ''' dividing that by Dtpp gives points.
    ''' </summary>
    Private Const Scale As Double = 50.0 / 14.0
    ''' <summary>
    ''' Horizontal offset in units for indices 1 to 6; index 1 is the base at 0, and InCntl fills
    ''' index 2 onward.
    ''' </summary>
    Dim Xg(6) As Double
    ''' <summary>
    ''' Bottom height of each level in units, (i - 1) * 50, so brick 2 sits at 50.
    ''' </summary>
    Dim Yg(6) As Double
    Dim nBrick As Integer
    ''' <summary>
    ''' Mean of Xg(2) to Xg(l) for the stack topped by brick l; CalBrick adds into it, so IniSet
    ''' must zero it before each run.
    ''' </summary>
    Dim SXg(6) As Double '重心 
    ''' <summary>
    ''' Resting place in mm of bricks 2 to 6 beside the stack: X is 130, and Y runs from 133 down by
    ''' 14 per brick.
    ''' </summary>
    Dim XNow(6) As Double
    Dim YNow(6) As Double
    ''' <summary>
    ''' Rectangle shapes for bricks 2 to 6; they are created on the first reset and reused
    ''' afterwards.
    ''' </summary>
    Dim PictBrick(6) As Microsoft.Office.Interop.Excel.Shape

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal container As System.ComponentModel.IContainer)
        MyClass.New()

        'Windows.Forms Classes Designer ないオブジェクトをサポートするためには、必要です。
        If (container IsNot Nothing) Then

            ' Registering with the container lets it dispose this ribbon along with its other
            ' components.
            container.Add(Me)

        End If

    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New(Globals.Factory.GetRibbonFactory())

        ' Windows.Forms Classes Designer ないオブジェクトをサポートするためには、必要です。
        InitializeComponent()

        AddHandler Button1.Click, AddressOf Button1_Click

    End Sub

    'Windows.Forms Classes Designer 必要です。
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If (disposing AndAlso components IsNot Nothing) Then
                components.Dispose()

            End If

        Finally
            MyBase.Dispose(disposing)

        End Try

    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Tab1 = Me.Factory.CreateRibbonTab
        Me.Group1 = Me.Factory.CreateRibbonGroup
        Me.Button1 = Me.Factory.CreateRibbonButton
        Me.Button2 = Me.Factory.CreateRibbonButton
        Me.Tab1.SuspendLayout()
        Me.Group1.SuspendLayout()
        '
        'Tab1
        '
        Me.Tab1.ControlId.ControlIdType = Microsoft.Office.Tools.Ribbon.RibbonControlIdType.Office
        Me.Tab1.Groups.Add(Me.Group1)
        Me.Tab1.Label = "pelreZa"
        Me.Tab1.Name = "Tab1"
        '
        'Group1
        '
        Me.Group1.Items.Add(Me.Button1)
        Me.Group1.Items.Add(Me.Button2)
        Me.Group1.Label = "煉瓦積み"
        Me.Group1.Name = "Group1"
        '
        'Button1
        '
        Me.Button1.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.Button1.Image = My.Resources.Resources.image276
        Me.Button1.Label = "計算開始"
        Me.Button1.Name = "Button1"
        Me.Button1.ShowImage = True
        '
        'Button2
        '
        Me.Button2.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.Button2.Image = My.Resources.Resources.image1
        Me.Button2.Label = "計算シートのリセット"
        Me.Button2.Name = "Button2"
        Me.Button2.ShowImage = True
        '
        'Ribbon1
        '
        Me.Name = "Ribbon1"
        Me.RibbonType = "Microsoft.Excel.Workbook"
        Me.Tabs.Add(Me.Tab1)
        Me.Tab1.ResumeLayout(False)
        Me.Tab1.PerformLayout()
        Me.Group1.ResumeLayout(False)
        Me.Group1.PerformLayout()

    End Sub

    Friend WithEvents Tab1 As Microsoft.Office.Tools.Ribbon.RibbonTab
    Friend WithEvents Group1 As Microsoft.Office.Tools.Ribbon.RibbonGroup
    Friend WithEvents Button1 As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents Button2 As Microsoft.Office.Tools.Ribbon.RibbonButton

    Private Sub Ribbon1_Load(sender As Object, e As Microsoft.Office.Tools.Ribbon.RibbonUIEventArgs) Handles MyBase.Load
    End Sub

    Private Sub Button1_Click(sender As Object, e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs)
        Try
            ' ResetSt zeroes nBrick and SXg and creates the shapes, InCntl counts and reads the
            ' inputs, and CalBrick needs both. Any exception ends in a message box.
            ResetSt()
            InCntl()
            CalBrick()
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("予期しないエラーが発生しました。[" & ex.Message & "]")
        End Try
    End Sub

    Private Sub Button2_Click(sender As Object, e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles Button2.Click
        Try
            ResetSt()
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("予期しないエラーが発生しました。[" & ex.Message & "]")
        End Try
    End Sub
    ' ----------------------------------------------------------------
    '      振り出し用
    ' ----------------------------------------------------------------
    Private Sub IniSet()
        ' Start state: Xg is 0 and Yg is 0, 50, up to 250 for levels 1 to 6, and the resting
        ' places are set for bricks 2 to 6.
        Dim i As Integer

        iErr = 0
        iRowCal = 0
        iRowDebug = 0

        For i = 1 To 6
            Xg(i) = 0.0
            Yg(i) = (i - 1) * 50

        Next
        nBrick = 0
        For i = 2 To 6
            SXg(i) = 0.0 '初期化
            XNow(i) = 130.0
            YNow(i) = 133 - (i - 2) * 14

        Next
    End Sub

    Private Sub ResetSt()
        ' Empties the input checks (columns 14 and 15, rows 7 to 11) and the results (columns 13
        ' to 15, rows 17 to 21), turns their fonts and the inputs' back to black, keeps the inputs,
        ' and puts the bricks back at their start. Sheet1 gets the bricks on the first reset.
        Dim i, j As Integer
        Dim O As Excel.Worksheet

        Call IniSet()
        With Globals.Sheet1
            .Select()
            ' Selecting Sheet1 makes ActiveSheet return it; each procedure gets its sheet this
            ' way, which also switches Excel's view to that sheet.
            O = Globals.ThisWorkbook.Application.ActiveSheet
        End With

        For i = 7 To 11
            For j = 13 To 15
                ' Column 13 of rows 7 to 11 holds the inputs, so its value is kept and only its
                ' colour is reset.
                If j <> 13 Then O.Cells(i, j).Value = Nothing
                O.Cells(i, j).Font.Color = RGB(0, 0, 0)
                O.Cells(i + 10, j).Value = Nothing
                O.Cells(i + 10, j).Font.Color = RGB(0, 0, 0)
            Next
        Next

        For i = 2 To 6
            If PictBrick(i) Is Nothing Then
                ' A brick is 100 by 50 units, 28 mm by 14 mm.
                PictBrick(i) = O.Shapes.AddShape(Microsoft.Office.Core.MsoAutoShapeType.msoShapeRectangle,
                    0, 0, 100 / Scale / Dtpp, 50 / Scale / Dtpp)
            End If
            With PictBrick(i)
                .Rotation = 0.0
                ' XNow and YNow are in mm; dividing by Dtpp gives points for Left and Top.
                .Left = XNow(i) / Dtpp
                .Top = YNow(i) / Dtpp
            End With
        Next
    End Sub

    Private Sub InCntl()
        Dim i As Integer
        Dim O As Excel.Worksheet

        With Globals.Sheet1
            .Select()
            O = Globals.ThisWorkbook.Application.ActiveSheet
        End With

        ' Reading stops at the first blank cell, so inputs above a blank are ignored; for example,
        ' rows 11 and 10 filled and row 9 blank give nBrick = 2.
        For i = 1 To 5

            iRowCal = 12 - i '行
            InBuff = Trim(O.Cells(iRowCal, 13).Value)

            If (InBuff = "") Then
                '未入力の場合
                Exit For

            End If

            ' A filled cell counts as a brick even if it fails the checks below; a non-numeric
            ' entry leaves its Xg at 0.
            nBrick = nBrick + 1

            If IsNumeric(InBuff) Then
                Xg(i + 1) = Val(InBuff)

                ' A negative value is still stored; the row is only marked.
                If Xg(i + 1) < 0 Then
                    Call OutCellErr(iRowCal, 13, "　入力値  >= 0として下さい。")
                End If

            Else

                Call OutCellErr(iRowCal, 13, "　数値を入力して下さい。")

            End If
        Next

    End Sub

    Private Sub CalBrick()

        Dim O As Excel.Worksheet
        Dim i, k, l As Integer
        Dim n As Integer
        With Globals.Sheet1
            .Select()
            O = Globals.ThisWorkbook.Application.ActiveSheet
        End With

        n = 0 '計算問題なし

        ' Step k places brick l = k + 1 with shape nBrick + 2 - k, so the shapes are used from the
        ' highest index down; with nBrick = 3 the order is 4, 3, 2.
        For k = 1 To nBrick '計算
            Call Sleep(1)
            l = k + 1
            With PictBrick(nBrick + 2 - k)
                .Rotation = 0.0 '回転無し
                ' Units become mm through Scale and are measured from 32.9 mm across and 98 mm
                ' down, then turned into points; brick 2 (Yg = 50) gets a Top of 98 - 14 = 84 mm,
                ' and each later brick sits 14 mm higher.
                .Left = (32.9 + Xg(l) / Scale) / Dtpp
                .Top = (98 - Yg(l) / Scale) / Dtpp
            End With

            For i = 1 To 2 'もう一度更新
                ' DoEvents lets Excel repaint the moved shape before the checks run.
                System.Windows.Forms.Application.DoEvents()
            Next

            '現在ブロックが前とかけ離れているか
            If Math.Abs(Xg(l) - Xg(l - 1)) > 50.0 Then
                Call Fall(nBrick + 2 - k, l)

                For i = 1 To 2 'もう一度更新
                    System.Windows.Forms.Application.DoEvents()
                Next
                n = 1 'NG
            Else
                '重心求める
                Dim IC As Integer
                IC = 0
                ' IC ends as l - 1, so SXg(l) is the mean of Xg(2) to Xg(l). For example, inputs
                ' 30, 60 and 90 give means of 30, 45 and then 60, which exceeds 50 and fails at
                ' the third brick.
                For i = 2 To l
                    IC = IC + 1 '測る

                    SXg(l) = SXg(l) + Xg(i)
                Next

                SXg(l) = SXg(l) / IC

                '積み荷するか?
                If SXg(l) > 50 Then
                    Call Fall(nBrick + 2 - k, l)

                    For i = 1 To 2 'もう一度更新
                        System.Windows.Forms.Application.DoEvents()
                    Next

                    n = 2 '積み荷NG
                End If

            End If

            ' Row 22 - k puts step 1 in row 21 and step 5 in row 17; after an overhang failure,
            ' SXg(l) is still the 0 set by IniSet.
            O.Cells(22 - k, 13).Value = SXg(l)

            If n <> 0 Then
                O.Cells(22 - k, 14).Value = "NG "
                If (n = 1) Then
                    O.Cells(22 - k, 15).Value = "積み上げた煉瓦の重心が50mmを超えました。"
                Else
                    O.Cells(22 - k, 15).Value = "煉瓦群の重心が50mmを超えました。"
                End If

                O.Cells(22 - k, 14).Font.Color = RGB(&HC0, 0, 0)

                O.Cells(22 - k, 15).Font.Color = RGB(&HC0, 0, 0)
            Else
                O.Cells(22 - k, 14).Value = "Cleared "

            End If
            ' Placing stops at the first failure, so later bricks stay at their resting places.
            If n <> 0 Then Exit Sub

        Next

    End Sub
    ' ----------------------------------------------------------------
    '      上に積む処理
    ' ----------------------------------------------------------------
    Private Sub Fall(ByVal n As Integer, ByVal NowB As Integer)
        ' Moves shape n, the brick at level NowB, off the stack; the path depends on the signed
        ' offset l from the brick below.
        Dim k As Integer
        Dim l As Double
        Dim m As Double
        Dim BlockH As Double
        BlockH = 14

        ' Because l is signed, every leftward offset and every offset up to 100 to the right take
        ' the first branch.
        l = Xg(NowB) - Xg(NowB - 1) '前のブロックとのずれ

        If l <= 100 Then
            Call Sleep(1)
            '移動する

            With PictBrick(n)
                ' The brick is turned upright and put to the right of the brick below, with Left
                ' at (32.9 + Xg(NowB - 1) + 160) / Scale mm.
                .Rotation = 90
                .Left = (32.9 + Xg(NowB - 1) + 160.0) / Scale / Dtpp
                .Top = ((98 - Yg(NowB)) / Scale + 6 * BlockH) / Dtpp
            End With

            Call Sleep(1)

            ' Each pass sets Top one BlockH (14 mm) lower; the last pass uses m = NowB - 0.5, so
            ' the brick ends (NowB + 3.5) * 14 mm below (98 - Yg(NowB)) / Scale, half a brick
            ' higher than in the other branch.
            For k = 2 To NowB '一つブロックおきに移動する

                If (k <> NowB) Then
                    m = k
                Else
                    '一番上は前のブロックに乗せる
                    m = k - 0.5
                End If

                With PictBrick(n)
                    .Top = ((98 - Yg(NowB)) / Scale + (m + 4) * BlockH) / Dtpp
                End With

            Next

        Else
            '隣に積んでいる
            Call Sleep(1)

            ' For offsets beyond 100 the brick keeps its rotation and its place across, and only
            ' Top drops, ending (NowB + 4) * 14 mm below (98 - Yg(NowB)) / Scale.
            For k = 2 To NowB '一つブロックおきに移動する
                With PictBrick(n)
                    .Top = ((98 - Yg(NowB)) / Scale + (k + 4) * BlockH) / Dtpp
                End With

            Next

        End If

    End Sub
    ' ----------------------------------------------------------------
    '  msec スリープ
    ' ----------------------------------------------------------------
    Private Sub Sleep(ByVal t As Integer)
        ' Busy-waits and calls DoEvents so Excel keeps repainting; the test reads the TimeSpan
        ' Seconds part, so t is in whole seconds and Sleep(1) pauses about one second.
        Dim First As Date
        Dim Later As TimeSpan

        First = System.DateTime.Now

        Do
            Later = System.DateTime.Now.Subtract(First)
            System.Windows.Forms.Application.DoEvents()
        Loop Until Later.Seconds >= t

    End Sub
    ' ----------------------------------------------------------------
    '      出力
    ' ----------------------------------------------------------------
    'エラーメッセージ
    Private Sub OutCellErr(ByVal iRow As Integer,
                         ByVal jCol As Integer, ByVal Msg As String)
        Dim O As Excel.Worksheet

        With Globals.Sheet1
            .Select()
            O = Globals.ThisWorkbook.Application.ActiveSheet
        End With

        ' Marks the row with "NG " in column 14 and the message in column 15, and colours those
        ' cells and the input cell (column jCol) dark red.
        O.Cells(iRow, 14).Value = "NG "

        O.Cells(iRow, 15).Value = Msg

        O.Cells(iRow, jCol).Font.color = RGB(&HC0, 0, 0)

        O.Cells(iRow, 14).Font.color = RGB(&HC0, 0, 0)

        O.Cells(iRow, 15).Font.color = RGB(&HC0, 0, 0)

        iErr = iErr + 1

    End Sub
    ' ================================================================
    '       初期化ルーチン  Ｉ１次元配列
    ' ================================================================
    Private Sub CLaI1(ByRef IArry() As Integer,
                         ByVal iE As Integer, ByVal IVal As Integer)
        ' Sets elements 1 to iE to IVal and leaves element 0 as it is, matching the 1-based arrays
        ' here; an iE beyond the upper bound throws.
        Dim i As Integer

        For i = 1 To iE
            IArry(i) = IVal
        Next

    End Sub
    '================================================================
    '　Ｄ1次元配列
    '================================================================
    Private Sub ClaD1(ByRef DArray() As Double, ByVal iE As Integer,
                        ByVal DVal As Double)
        ' Same as CLaI1 for a Double array: fills elements 1 to iE and leaves element 0.
        Dim i As Integer

        For i = 1 To iE
            DArray(i) = DVal
        Next

    End Sub
    ' ================================================================
    '       　Ｉ　2次元配列
    ' ================================================================
    Private Sub ClaI2(ByRef IArry2(,) As Integer,
                         ByVal iE As Integer, ByVal jE As Integer,
                         ByVal IVal As Integer)
        ' Fills rows 1 to iE and columns 1 to jE; index 0 of either dimension is left untouched.
        Dim i, j As Integer

        For i = 1 To iE

            For j = 1 To jE
                IArry2(i, j) = IVal
            Next
        Next

    End Sub
    ' ================================================================
    '   Debug印刷
    ' ================================================================
    Private Sub DumpOut1D(ByVal Msg As String, ByRef A() As Double, ByVal nC As Integer)
        Dim i As Integer
        Dim O As Excel.Worksheet

        ' With iBug at 0, nothing is written and Sheet2 is not selected.
        If iBug = 0 Then Exit Sub
        With Globals.Sheet2
            .Select()
            O = Globals.ThisWorkbook.Application.ActiveSheet
        End With
        ' Each dump leaves a blank row, puts the title in column 1, then writes a row of indices
        ' and a row of values from column 3.
        iRowDebug = iRowDebug + 2
        O.Cells(iRowDebug, 1).Value = "［　" & Msg & "　］"
        iRowDebug = iRowDebug + 1

        For i = 1 To nC
            O.Cells(iRowDebug, i + 2).Value = i
        Next

        iRowDebug = iRowDebug + 1

        For i = 1 To nC
            O.Cells(iRowDebug, i + 2).Value = A(i)
        Next

    End Sub
    '================================================================
    '   Debug印刷         I
    '================================================================
    Private Sub DumpOut2I(ByVal Msg As String, ByRef A(,) As Integer,
                           ByVal nR As Integer, ByVal nC As Integer)
        Dim i, j As Integer
        Dim O As Excel.Worksheet
        If iBug = 0 Then Exit Sub

        With Globals.Sheet2
            .Select()
            O = Globals.ThisWorkbook.Application.ActiveSheet
        End With

        iRowDebug = iRowDebug + 2
        O.Cells(iRowDebug, 1).Value = "［　" & Msg & "　］"
        iRowDebug = iRowDebug + 1

        For j = 1 To nC
            O.Cells(iRowDebug, j + 2).Value = j
        Next

        ' Each array row gets its own sheet row, with its index in column 2 and its values from
        ' column 3.
        For i = 1 To nR
            iRowDebug = iRowDebug + 1
            O.Cells(iRowDebug, 2).Value = i

            For j = 1 To nC
                O.Cells(iRowDebug, j + 2).Value = A(i, j)
            Next
        Next

    End Sub


End Class

Partial Class ThisRibbonCollection

    <System.Diagnostics.DebuggerNonUserCode()> _
    Friend ReadOnly Property Ribbon1() As Ribbon1
        Get
            ' Returns the instance of this ribbon held by the collection.
            Return Me.GetRibbon(Of Ribbon1)()
        End Get
    End Property
End Class
