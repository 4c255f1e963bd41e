''' <summary>
''' Asks whether to overwrite a file that already exists and reports the choice through
''' DialogResult. Setting FileName rewrites the prompt, and Load writes it again when the form
''' opens. Each button sets its own result and closes the dialog.
''' </summary>
Public Class OverwriteBox
    Protected m_FileName As String

    Property FileName() As String
        Get
            Return m_FileName
        End Get
        Set(ByVal Value As String)
            m_FileName = Value
            Label1.Text = m_FileName & " Already Exists! Do you want to overwrite this file?"
        End Set
    End Property

    Private Sub OverwriteBox_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Label1.Text = m_FileName & " Already Exists! Do you want to overwrite this file?"
    End Sub

    Private Sub btnOverwrite_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOverwrite.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub btnAppend_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAppend.Click
        ' Ignore stands for the append choice, so the caller can tell it apart from overwrite (OK)
        ' and cancel.
        Me.DialogResult = Windows.Forms.DialogResult.Ignore
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

End Class
