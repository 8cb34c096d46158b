' Sets up the main window and routes its menu commands. On load it first builds the database
' connection string from the application directory, then runs the category setup and fills the
' category view. It then installs the statistics control, enabling its tab once the dispatcher is
' idle. The edit, load, help and topmost menus each open a dialog, file or mode, and closing the
' window saves the category index.
Imports System.ComponentModel
Imports System.Windows
Imports Microsoft.Win32

''' <summary>
''' Interaction logic for MainWindow.xaml
''' </summary>
Public Class MainWindow

    ''' <summary>
    ''' This runs on every close, including the one that mnuExit_Click starts by calling Close.
    ''' </summary>
    Private Sub MainWindow_Closing(sender As System.Object, e As CancelEventArgs) Handles Me.Closing
        clsCategories.SaveIndex()
    End Sub

    Private Sub MainWindow_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' Any failure shows the error and skips the remaining steps, so the statistics control is
        ' never installed.
        Try
            g_connectionstring = String.Format("Data Source={0}\Files\OscarsV2.db;Version=3;", My.Application.Info.DirectoryPath)
            Call clsCategories.Initialize()
            Call Categories.LoadCategories()
            Dim stats = New ucStatistics()
            ' ContextIdle defers enabling the tab until the dispatcher finishes pending work,
            ' which includes the content assignment below.
            Me.Dispatcher.BeginInvoke(New Action(Sub()
                                                     tabStatistics.IsEnabled = True
                                                 End Sub), System.Windows.Threading.DispatcherPriority.ContextIdle)
            tabStatistics.Content = stats
        Catch ex As Exception
            Call clsError.ShowError(ex)
            Return
        End Try
    End Sub

    Private Sub mnuAbout_Click(sender As System.Object, e As RoutedEventArgs) Handles mnuAbout.Click
        Dim dlg = New winAbout()
        dlg.ShowDialog()
    End Sub

    Private Sub mnuEditCategories_Click(sender As System.Object, e As RoutedEventArgs) Handles mnuEditCategories.Click
        Try
            Dim dlg As New winCategories()
            ' ShowDialog returns a nullable Boolean, and Nothing counts as False here, so
            ' categories reload only when the dialog reports True.
            If (dlg.ShowDialog()) Then
                Call clsCategories.GetCategories()
                Call Categories.LoadCategories()
            End If
        Catch ex As Exception
            Call clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub mnuExit_Click(sender As System.Object, e As RoutedEventArgs) Handles mnuExit.Click
        Call Me.Close()
    End Sub

    Private Sub mnuHelp_Click(sender As System.Object, e As RoutedEventArgs) Handles mnuHelp.Click
        Dim hlp As String = System.IO.Path.Combine(My.Application.Info.DirectoryPath, "JaldeTro.chm")
        ' If the help file is absent, the click does nothing and shows no message.
        If (System.IO.File.Exists(hlp)) Then
            System.Diagnostics.Process.Start(hlp)
        End If
    End Sub

    Private Sub mnuLoad_Click(sender As System.Object, e As RoutedEventArgs) Handles mnuLoad.Click
        Try
            Dim dlg = New OpenFileDialog()
            dlg.Filter = "Profiler exports (*.xml)|*.xml"
            dlg.FilterIndex = 0
            dlg.Title = "Select exported collection"
            If dlg.ShowDialog() Then
                ' If Load throws, the catch runs before the tab is enabled, so the tab stays
                ' disabled and unselected.
                Call Collection.Load(dlg.FileName)
                tabCollection.IsEnabled = True
                tabMain.SelectedItem = tabCollection
            End If
            dlg = Nothing
        Catch ex As Exception
            Call clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' This also enables the statistics tab when Stats raises StatisticsDone.
    ''' </summary>
    Private Sub Stats_StatisticsDone() Handles Stats.StatisticsDone
        tabStatistics.IsEnabled = True
    End Sub

    Private Sub mnuTopmost_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles mnuTopmost.Click
        Me.Topmost = Not (Me.Topmost)
    End Sub

End Class
