''' <summary>
''' Reports an exception to the user.
''' </summary>
Public Class clsError

#Region "Methods"

    ''' <summary>
    ''' Shows the error dialog for ex on the UI thread, from any thread, and waits until the user
    ''' closes it.
    ''' </summary>
    Public Shared Sub ShowError(ex As Exception)
        System.Windows.Application.Current.Dispatcher.Invoke(Sub()
                                                                 Dim dlg As New winError(ex)
                                                                 dlg.ShowDialog()
                                                             End Sub)
    End Sub

#End Region

End Class
