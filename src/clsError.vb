''' <summary>
''' Reports an exception to the user.
''' </summary>
Public Class clsError

#Region "Methods"

    ''' <summary>
    ''' Shows the error dialog for ex and waits until the user closes it.
    ''' </summary>
    Public Shared Sub ShowError(ex As Exception)
        Dim dlg As New winError(ex)
        dlg.ShowDialog()
    End Sub

#End Region

End Class
