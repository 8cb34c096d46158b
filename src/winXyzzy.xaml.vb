' Shows a window that closes itself five seconds after loading, or at once on a mouse press; each
' handler passes errors to clsError.ShowError.
Imports System.Windows.Threading

Public Class winXyzzy

    Private WithEvents m_Timer As New DispatcherTimer

    Private Sub winXyzzy_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            ' TimeSpan(0, 0, 5) is hours, minutes, seconds, so five seconds.
            m_Timer.Interval = New TimeSpan(0, 0, 5)
            m_Timer.Start()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub m_Timer_Tick(sender As Object, e As EventArgs) Handles m_Timer.Tick
        Try
            ' Stopping first means the timer fires only once.
            m_Timer.Stop()
            Me.Close()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub winXyzzy_MouseDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Me.MouseDown
        Try
            m_Timer.Stop()
            Me.Close()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub
End Class
