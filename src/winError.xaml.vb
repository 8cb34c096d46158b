Public Class winError

    Private m_Ex As Exception

    ''' <summary>
    ''' ex must not be Nothing, because the Loaded handler calls m_Ex.ToString.
    ''' </summary>
    Public Sub New(ByVal ex As Exception)
        ' This call is required by the designer.
        InitializeComponent()
        m_Ex = ex
        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click
        Close()
    End Sub

    Private Sub winError_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Dim App As Microsoft.VisualBasic.ApplicationServices.AssemblyInfo

        App = My.Application.Info
        txtProgram.Text = App.ProductName
        txtVersion.Text = String.Format("{0}.{1}.{2}", App.Version.Major, App.Version.Minor, App.Version.Build)
        App = Nothing
        txtTime.Text = Now.ToShortDateString & " " & Now.ToLongTimeString
        txtOS.Text = My.Computer.Info.OSFullName
        txtError.Text = FilterErrorText(m_Ex.ToString)

    End Sub

    ''' <summary>
    ''' Keeps the first line, which holds the exception type and message, plus only the stack frames
    ''' that carry a ".vb:" file position.
    ''' </summary>
    Private Function FilterErrorText(ErrorText As String) As String
        Dim lines() As String
        Dim Result As Text.StringBuilder

        ' Splitting on vbCr leaves each later piece starting with vbLf, so a vbCr put back in
        ' front keeps each break a vbCrLf, which the mail body sends as %0D%0A.
        lines = ErrorText.Split(vbCr)

        Result = New Text.StringBuilder
        Result.Append(lines(0))

        For Each line In lines
            If line.Contains(".vb:") Then Result.Append(vbCr & line)
        Next


        Return Result.ToString

    End Function

    Private Sub btnEmail_Click(sender As Object, e As RoutedEventArgs) Handles btnEmail.Click
        Dim EmailTo As String
        Dim Subject As String
        Dim Body As String
        Dim Command As String

        Try
            EmailTo = "bugreport@mail.example"
            Subject = String.Format("Error in {0}", txtProgram.Text)
            ' A mailto body is part of a URL, so line breaks are sent as percent-encoded %0D%0A.
            Body = String.Format("{0} ver. {1}%0D%0ATime: {2}%0D%0AOS: {3}%0D%0A%0D%0A{4}", txtProgram.Text, txtVersion.Text, txtTime.Text, txtOS.Text, txtError.Text.Replace(vbCrLf, "%0D%0A"))
            Command = String.Format("mailto:{0}?subject={1}&body={2}", EmailTo, Subject, Body)
            Process.Start(Command)

        Catch ex As Exception
            MessageBox.Show("Unable to create email")

        Finally
            ' The window closes whether or not the mail client opened.
            Close()

        End Try

    End Sub
End Class
