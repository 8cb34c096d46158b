Imports System.ComponentModel

Namespace ProfilerData

    ''' <summary>
    ''' Reads the XML collection export: a Collection element holding one DVD element per profile.
    ''' </summary>
    Public Class ProData
        Inherits BackgroundWorker

        ''' <summary>
        ''' A profile's title and ID.
        ''' </summary>
        Public Structure TitleID
            Dim Title As String
            Dim ID As String
        End Structure

        ''' <summary>
        ''' The profiles read by Load, keyed by ID.
        ''' </summary>
        Public ProfilerDictionary As Dictionary(Of String, clsProfile)
        ''' <summary>
        ''' The profiles read by Load, in the order of the export.
        ''' </summary>
        Public TitleList() As TitleID

#Region "Methods"

        ''' <summary>
        ''' Reads FileName on the calling thread, reports ProgressChanged in percent and raises
        ''' RunWorkerCompleted before it returns. Only profiles of CollectionType are kept, all of
        ''' them when it is empty.
        ''' </summary>
        Public Sub Load(FileName As String, CollectionType As String)
            Try
                ProfilerDictionary = New Dictionary(Of String, clsProfile)
                Dim titles As New List(Of TitleID)
                Dim dvds As List(Of XElement) = XDocument.Load(FileName).<Collection>.<DVD>.ToList()
                For i As Integer = 0 To dvds.Count - 1
                    Dim dvd As XElement = dvds(i)
                    If CollectionType = String.Empty OrElse dvd.<CollectionType>.Value = CollectionType Then
                        Dim profile As New clsProfile With {
                            .ID = dvd.<ID>.Value,
                            .Title = dvd.<Title>.Value,
                            .OriginalTitle = If(dvd.<OriginalTitle>.Value, String.Empty),
                            .ProductionYear = dvd.<ProductionYear>.Value,
                            .ReviewMovie = Val(dvd.<Review>.@Film) / 2
                        }
                        ProfilerDictionary.Add(profile.ID, profile)
                        titles.Add(New TitleID With {.Title = profile.Title, .ID = profile.ID})
                    End If
                    OnProgressChanged(New ProgressChangedEventArgs((i + 1) * 100 \ dvds.Count, Nothing))
                Next
                TitleList = titles.ToArray()
                OnRunWorkerCompleted(New RunWorkerCompletedEventArgs(Nothing, Nothing, False))
            Catch ex As Exception
                clsError.ShowError(ex)
            End Try
        End Sub

#End Region

    End Class

End Namespace
