Namespace My
    ''' <summary>
    ''' The program starts with the import wizard, Form1.
    ''' </summary>
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.ImportScubase.Form1
        End Sub
    End Class
End Namespace
