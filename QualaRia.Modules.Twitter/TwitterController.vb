''' <summary>
''' The module's search history, through the DataProvider.
''' </summary>
Public Class TwitterController

    ''' <summary>
    ''' The check is by user and text only; no module is passed.
    ''' </summary>
    Public Function DoesSearchHistoryExist(ByVal UserId As Integer, ByVal SearchText As String) As Boolean
        Return DataProvider.Instance().DoesSearchHistoryExist(UserId, SearchText)
    End Function

    ''' <summary>
    ''' Returns whatever Integer the provider returns for the added row.
    ''' </summary>
    Public Function AddSearchHistory(ByVal ModuleId As Integer, ByVal UserId As Integer, ByVal SearchText As String) As Integer
        Return DataProvider.Instance().AddSearchHistory(ModuleId, UserId, SearchText)
    End Function

    ''' <summary>The module's saved searches whose text contains SearchText.</summary>
    Public Function GetSearchHistoryByModuleIdLike(ByVal ModuleId As Integer, ByVal SearchText As String) As SearchHistoryInfoCollection
        ' Each call fills a new collection from the provider's reader.
        Dim history As New SearchHistoryInfoCollection
        history.Fill(DataProvider.Instance().GetSearchHistoryByModuleIdLike(ModuleId, SearchText))
        Return history
    End Function

End Class
