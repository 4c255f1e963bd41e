' Stand-in for the third-party EnhancedGlassButton.GlassButton, which no package registry serves: a
' plain Button whose ToolTipText shows as its tooltip. AnimateGlow is kept as set; the glow itself
' is not drawn. Only the members LayerGenMMX and its plugins use are here.
Imports System.Windows.Forms

Public Class GlassButton
    Inherits Button

    Private ReadOnly m_ToolTip As New ToolTip()
    Private m_ToolTipText As String = ""
    Private m_AnimateGlow As Boolean

    Public Property ToolTipText() As String
        Get
            Return m_ToolTipText
        End Get
        Set(ByVal value As String)
            m_ToolTipText = value
            m_ToolTip.SetToolTip(Me, value)
        End Set
    End Property

    Public Property AnimateGlow() As Boolean
        Get
            Return m_AnimateGlow
        End Get
        Set(ByVal value As Boolean)
            m_AnimateGlow = value
        End Set
    End Property

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then m_ToolTip.Dispose()
        MyBase.Dispose(disposing)
    End Sub

End Class
