' Draws a speed gauge as MaxValue bars of rising height, filling the first Value of them in one
' colour blended between EmptyColor and FullColor by Value/MaxValue. Every property setter and
' each size change invalidate the control, so OnPaint recomputes geometry and colour from the
' current fields. The setters keep MaxValue at least 1 and Value within 0..MaxValue, which the
' drawing divides by.
Namespace FileSend
''' <summary>
''' 网速图标用户控件
''' </summary>
''' <remarks>
''' 2010-5-24 加入用户控件
''' </remarks>
Public Class MyNetSpeed
    Inherits UserControl
    Private _MaxValue As Integer = 5  '最大值
    Private _Value As Integer = 3 '当前值
    Private _FullColor As Color = Color.FromArgb(0, 192, 0)  '格子满的颜色
    Private _EmptyColor As Color = Color.Red '格子空的颜色
    Public Sub New()
        InitializeComponent()

    End Sub
    ''' <summary>
    ''' 最大值
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property MaxValue() As Integer
        Get
            Return _MaxValue
        End Get
        Set(ByVal v As Integer)
            If v < 1 Then v = 1       '最起码也设为1,0好象有BUG:SPWidth时会除以0  
            ' Lowering the maximum clamps Value through its property, so ValueChanged can fire
            ' before _MaxValue is updated.
            If Value > v Then Value = v
            _MaxValue = v
            Me.Invalidate()
        End Set
    End Property
    ''' <summary>
    ''' This is the gap before each bar, and all MaxValue gaps together take a quarter of the width:
    ''' Width 100 and MaxValue 5 give 5 pixels.
    ''' </summary>
    Private ReadOnly Property SPWidth() As Double
        Get
            Return Me.Width * 0.25 / _MaxValue
        End Get
    End Property
    Public Property Value() As Integer
        Get
            Return _Value
        End Get
        Set(ByVal v As Integer)
            If v < 0 Then v = 0
            If v > _MaxValue Then v = _MaxValue
            ' ValueChanged is raised only when the clamped value differs, though the control
            ' repaints on every assignment.
            Dim IsChange As Boolean = _Value <> v
            _Value = v
            Me.Invalidate()
            If IsChange Then
                RaiseEvent ValueChanged()
            End If
        End Set
    End Property
    Public Property FullColor() As Color
        Get
            Return _FullColor
        End Get
        Set(ByVal Value As Color)
            _FullColor = Value
            Me.Invalidate()
        End Set
    End Property
    Public Property EmptyColor() As Color
        Get
            Return _EmptyColor
        End Get
        Set(ByVal Value As Color)
            _EmptyColor = Value
            Me.Invalidate()
        End Set
    End Property

    Protected Overrides Sub OnSizeChanged(ByVal e As System.EventArgs)
        MyBase.OnSizeChanged(e)
        Me.Invalidate()
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)

        Dim G As Graphics = e.Graphics

        '计算某一格子的宽度,G.FillRectangle函数不支持小于1的宽度,故不用除法,而用减法间接实现
        Dim W As Double = (Me.Width - _MaxValue * SPWidth) / _MaxValue
        Dim R As Integer
        Dim Gr As Integer
        Dim B As Integer
        Dim C As Color
        Dim H As Double = Me.Height / _MaxValue ' MaxValue=0时,执行此句会运行期出错

        '当前态颜色===================================== 
        If FullColor.R = EmptyColor.R Then
            R = FullColor.R
        ElseIf FullColor.R > EmptyColor.R Then
            R = EmptyColor.R + CByte(FullColor.R - EmptyColor.R) * Value \ _MaxValue
        Else
            R = EmptyColor.R - CByte(EmptyColor.R - FullColor.R) * Value \ _MaxValue
        End If

        If FullColor.G = EmptyColor.G Then
            Gr = FullColor.G
        ElseIf FullColor.G > EmptyColor.G Then
            Gr = EmptyColor.G + CByte(FullColor.G - EmptyColor.G) * Value \ _MaxValue
        Else
            Gr = EmptyColor.G - CByte(EmptyColor.G - FullColor.G) * Value \ _MaxValue
        End If

        If FullColor.B = EmptyColor.B Then
            B = FullColor.B
        ElseIf FullColor.B > EmptyColor.B Then
            B = EmptyColor.B + CByte(FullColor.B - EmptyColor.B) * Value \ _MaxValue
        Else
            B = EmptyColor.B - CByte(EmptyColor.B - FullColor.B) * Value \ _MaxValue
        End If

        C = Color.FromArgb(R, Gr, B)
        ' ==================================================

        Dim Sb As New SolidBrush(C)

        '画已填充部分,象温度计从下向上逐格填充
        For i As Integer = 1 To Value
            ' Bar i starts at x = (i-1)*(W+SPWidth)+SPWidth and its bottom sits near MaxValue*H +
            ' 1, so taller bars step up to the right; with Value 0 nothing is drawn.
            G.FillRectangle(Sb, CInt((i - 1) * (W + SPWidth) + SPWidth), CInt((_MaxValue - i) * H) + 1, CInt(W), CInt(H * i))
        Next
        Sb.Dispose()
    End Sub

    Public Event ValueChanged()
End Class
End Namespace
