Imports System.Reflection
Imports System.Windows.Forms

''' <summary>
''' Answers the modal boxes a job opens, so that no test waits on one: a timer in the box's own
''' message loop hands each new modal form to the answer (or closes it), and records the text of
''' every message box on the way.
''' </summary>
Friend Module Dialogs

    Function RunModal(ByVal show As Action, Optional ByVal answer As Action(Of Form) = Nothing) As List(Of String)
        Dim texts As New List(Of String)
        Dim seen As New List(Of Form)(Application.OpenForms.Cast(Of Form)())
        Dim t As New Timer() With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               For Each box As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                   If box.Modal AndAlso Not seen.Contains(box) Then
                                       seen.Add(box)
                                       Dim field As FieldInfo = box.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic)
                                       If field IsNot Nothing Then texts.Add(CStr(field.GetValue(box)))
                                       If answer Is Nothing OrElse field IsNot Nothing Then box.Close() Else answer(box)
                                   End If
                               Next
                           End Sub
        t.Start()
        Try
            show()
        Finally
            t.Dispose()
        End Try
        Return texts
    End Function

    Function ButtonOf(ByVal box As Form, ByVal text As String) As Button
        Return box.Controls.OfType(Of Button)().First(Function(b) b.Text = text)
    End Function

End Module
