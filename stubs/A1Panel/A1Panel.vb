' Stand-in for the third-party Owf.Controls.A1Panel, which no package registry serves: a container
' panel that paints a drop shadow, a rounded gradient body, a border and an optional image from the
' properties the designer sets. Only the members LayerGenMMX uses are here.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms

Public Class A1Panel
    Inherits Panel

    Private m_BorderColor As Color = Color.Gray
    Private m_GradientStartColor As Color = Color.White
    Private m_GradientEndColor As Color = Color.Gray
    Private m_Image As Image
    Private m_ImageLocation As Point = New Point(4, 4)
    Private m_RoundCornerRadius As Integer = 4
    Private m_ShadowOffSet As Integer = 5

    Public Sub New()
        Me.SetStyle(ControlStyles.SupportsTransparentBackColor Or ControlStyles.ResizeRedraw Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.UserPaint, True)
    End Sub

    Public Property BorderColor() As Color
        Get
            Return m_BorderColor
        End Get
        Set(ByVal value As Color)
            m_BorderColor = value
            Me.Invalidate()
        End Set
    End Property

    Public Property GradientStartColor() As Color
        Get
            Return m_GradientStartColor
        End Get
        Set(ByVal value As Color)
            m_GradientStartColor = value
            Me.Invalidate()
        End Set
    End Property

    Public Property GradientEndColor() As Color
        Get
            Return m_GradientEndColor
        End Get
        Set(ByVal value As Color)
            m_GradientEndColor = value
            Me.Invalidate()
        End Set
    End Property

    Public Property Image() As Image
        Get
            Return m_Image
        End Get
        Set(ByVal value As Image)
            m_Image = value
            Me.Invalidate()
        End Set
    End Property

    Public Property ImageLocation() As Point
        Get
            Return m_ImageLocation
        End Get
        Set(ByVal value As Point)
            m_ImageLocation = value
            Me.Invalidate()
        End Set
    End Property

    Public Property RoundCornerRadius() As Integer
        Get
            Return m_RoundCornerRadius
        End Get
        Set(ByVal value As Integer)
            m_RoundCornerRadius = Math.Max(0, value)
            Me.Invalidate()
        End Set
    End Property

    Public Property ShadowOffSet() As Integer
        Get
            Return m_ShadowOffSet
        End Get
        Set(ByVal value As Integer)
            m_ShadowOffSet = Math.Max(0, value)
            Me.Invalidate()
        End Set
    End Property

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        Dim body As New Rectangle(0, 0, Me.Width - m_ShadowOffSet - 1, Me.Height - m_ShadowOffSet - 1)
        MyBase.OnPaint(e)
        If body.Width <= 0 OrElse body.Height <= 0 Then Exit Sub
        e.Graphics.SmoothingMode = SmoothingMode.AntiAlias

        If m_ShadowOffSet > 0 Then
            Dim shadow As Rectangle = body
            shadow.Offset(m_ShadowOffSet, m_ShadowOffSet)
            Using path As GraphicsPath = RoundedRectangle(shadow), brush As New SolidBrush(Color.FromArgb(80, Color.Black))
                e.Graphics.FillPath(brush, path)
            End Using
        End If

        Using path As GraphicsPath = RoundedRectangle(body), brush As New LinearGradientBrush(body, m_GradientStartColor, m_GradientEndColor, LinearGradientMode.Vertical), pen As New Pen(m_BorderColor)
            e.Graphics.FillPath(brush, path)
            e.Graphics.DrawPath(pen, path)
        End Using

        If m_Image IsNot Nothing Then e.Graphics.DrawImage(m_Image, m_ImageLocation)
    End Sub

    Private Function RoundedRectangle(ByVal r As Rectangle) As GraphicsPath
        Dim path As New GraphicsPath()
        Dim d As Integer = Math.Min(m_RoundCornerRadius * 2, Math.Min(r.Width, r.Height))
        If d <= 0 Then
            path.AddRectangle(r)
            Return path
        End If
        path.AddArc(r.X, r.Y, d, d, 180, 90)
        path.AddArc(r.Right - d, r.Y, d, d, 270, 90)
        path.AddArc(r.Right - d, r.Bottom - d, d, d, 0, 90)
        path.AddArc(r.X, r.Bottom - d, d, d, 90, 90)
        path.CloseFigure()
        Return path
    End Function

End Class
