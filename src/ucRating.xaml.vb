' Shows a rating as a row of star images in spStars and keeps the value for the Rating property.
' SetStars adds stars through AddStar, which loads the named PNG from the application's Resources.
Imports System.Windows.Controls
Imports System.Windows.Media.Imaging

Public Class ucRating
    Private m_Rating As Double

    Public Sub SetStars(ByVal Rating As Double)
        Try
            m_Rating = Rating

            ' Ratings of zero or below add no stars. For 3.5, floor is 3, giving three gold stars
            ' and then one half star; 3.1 also gets a half star, since any remainder counts.
            If Rating > 0 Then
                Dim floor As Integer = CType(Math.Truncate(Rating), Integer)
                For i = 1 To floor
                    AddStar("GoldStar")
                Next
                If Rating - floor > 0 Then
                    AddStar("HalfGold")
                End If
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub AddStar(ByVal Name As String)
        Try
            Dim img = New Image()
            img.Height = 15

            Dim bitmap = New BitmapImage()
            bitmap.BeginInit()
            bitmap.UriSource = New Uri($"pack://application:,,,/Resources/{Name}.png", UriKind.Absolute)
            bitmap.EndInit()
            img.Source = bitmap
            spStars.Children.Add(img)
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ReadOnly Property Rating() As Double
        Get
            Return m_Rating
        End Get
    End Property
End Class
