''' <summary>
''' Holds the shared connection string and the winner and nominee tag texts.
''' </summary>
Module modCommon
    Public g_connectionstring As String
    Public Const winTag = "(Winner)"
    Public Const nominatedTag = "(Nominated)"
End Module
