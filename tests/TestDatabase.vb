Imports System.IO

''' <summary>
''' Points the program at a fresh copy of the shipped database.
''' </summary>
Module TestDatabase

    Function UseCopyOfDatabase() As String
        Dim source As String = Path.Combine(Path.GetDirectoryName(GetType(TestDatabase).Assembly.Location), "Files", "OscarsV2.db")
        Dim copy As String = Path.GetTempFileName()
        File.Copy(source, copy, True)
        g_connectionstring = $"Data Source={copy};Version=3;"
        Return copy
    End Function

End Module
