''' <summary>
''' Progress dialog whose properties read and write the progress bar and caption label directly. The
''' form keeps no state of its own. The setters repaint straight away, so the dialog stays current
''' while the caller runs a long loop on the UI thread.
''' </summary>
Public Class PleaseWait

    Property MinValue() As Integer
        Get
            Return Me.pbProgress.Minimum
        End Get
        Set(ByVal Value As Integer)
            Me.pbProgress.Minimum = Value
        End Set
    End Property

    Property MaxValue() As Integer
        Get
            Return Me.pbProgress.Maximum
        End Get
        Set(ByVal Value As Integer)
            Me.pbProgress.Maximum = Value
        End Set
    End Property

    Property CaptionLabel() As String
        Get
            Return Me.lblTableLabel.Text
        End Get
        Set(ByVal Value As String)
            Me.lblTableLabel.Text = Value
            Me.lblTableLabel.Refresh()
        End Set
    End Property

    Property CurrentValue() As Integer
        Get
            Return Me.pbProgress.Value
        End Get
        Set(ByVal Value As Integer)
            ' ProgressBar throws ArgumentOutOfRangeException for a value outside Minimum..Maximum,
            ' so set MinValue and MaxValue before CurrentValue.
            Me.pbProgress.Value = Value
            Me.pbProgress.Refresh()
        End Set
    End Property

    Private Sub PleaseWait_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

End Class
