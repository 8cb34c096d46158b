Public Class clsOscar

    Public Structure MovieStruct
        Dim Title As String
        Dim Tmdb_ID As String
        Dim Imdb_Id As String
    End Structure

    Public Category As String
    Public Year As String
    ''' <summary>
    ''' Nominees and Movies stay Nothing until assigned, so check them before iterating.
    ''' </summary>
    Public Nominees() As String
    Public Movies() As MovieStruct
    Public Won As Boolean

End Class
