' The start: the compiler supplies Sub Main, which runs My.Application with Form1 as its main form.
Namespace My
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.Form1
        End Sub
    End Class
End Namespace
