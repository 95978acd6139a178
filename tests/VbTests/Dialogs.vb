Imports System.Windows.Forms

''' <summary>Closes the message boxes a job opens while a test runs it.</summary>
Module Dialogs

    ''' <summary>Runs act and closes each message box it opens, adding its title to titles when given; gives act's result.</summary>
    Function ClosingDialogs(Of T)(ByVal act As Func(Of T), Optional ByVal titles As List(Of String) = Nothing) As T
        Dim onIdle As EventHandler =
            Sub(s, e)
                For Each f In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Modal AndAlso x.Visible).ToList()
                    If titles IsNot Nothing Then titles.Add(f.Text)
                    f.Close()
                Next
            End Sub
        AddHandler Application.Idle, onIdle
        Try
            Return act()
        Finally
            RemoveHandler Application.Idle, onIdle
        End Try
    End Function

End Module
