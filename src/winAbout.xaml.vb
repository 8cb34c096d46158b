Imports System.Windows

Class winAbout
    Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click

        Close()

    End Sub

    Private Sub hlink_RequestNavigate(sender As Object, e As Navigation.RequestNavigateEventArgs) Handles hlink.RequestNavigate

        Try
            Process.Start(New ProcessStartInfo(e.Uri.AbsoluteUri))
            ' Handled is set only after Process.Start succeeds, so a failure goes to the error
            ' display instead.
            e.Handled = True
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    Private Sub winAbout_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        'Called when the window is first loaded
        Dim ver As Version
        Dim DateModified As DateTime
        Dim NewVersion As String

        Try
            DateModified = (New System.IO.FileInfo(System.Reflection.Assembly.GetExecutingAssembly().Location)).LastWriteTime
            'Version
            txtProgram.Text = My.Application.Info.ProductName
            ver = My.Application.Info.Version
            txtVersion.Text = String.Format("Version {0}.{1}.{2} {3}", ver.Major, ver.Minor, ver.Build, DateModified.ToShortDateString)
            ver = Nothing

            'Copyright
            txtCopyright.Text = My.Application.Info.Copyright

            'Update information
            NewVersion = clsUpdate.CheckUpdate
            ' An empty result from CheckUpdate means no newer version; any other text is shown as
            ' the available version.
            If NewVersion = String.Empty Then
                'No new version is available
                brdCurrent.Visibility = Visibility.Visible
            Else
                'A new version is available
                brdNewVersion.Visibility = Visibility.Visible
                txtNewVer.Text = String.Format("Version {0} is available.", NewVersion)
            End If

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

End Class
