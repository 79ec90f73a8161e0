''' <summary>
''' The module's data access. Instance() creates the provider that web.config names, from the
''' provider's own assembly, which is loaded by name.
''' </summary>
Public MustInherit Class DataProvider

#Region " Shared Methods "

    ''' <summary>
    ''' Holds the provider created by the first Instance() call; later calls reuse it.
    ''' </summary>
    Private Shared p_Provider As DataProvider = Nothing

    Public Shared Function Instance() As DataProvider
        If p_Provider Is Nothing Then
            ' CType throws InvalidCastException unless the created object inherits this
            ' DataProvider. A Nothing result leaves the cache empty, so the next call tries again.
            p_Provider = CType(DotNetNuke.Framework.Reflection.CreateObject("data", "QualaRia.Modules.Twitter", "QualaRia.Modules.Twitter.SqlDataProvider"), DataProvider)
        End If
        Return p_Provider
    End Function

#End Region

#Region " Abstract Methods "

    Public MustOverride Function AddSearchHistory(ByVal ModuleId As Integer, ByVal UserId As Integer, ByVal SearchText As String) As Integer
    Public MustOverride Sub DeleteSearchHistory(ByVal SearchId As Integer)
    ''' <summary>
    ''' Takes no module id, so it covers a user's text in every module.
    ''' </summary>
    Public MustOverride Function DoesSearchHistoryExist(ByVal UserId As Integer, ByVal SearchText As String) As Boolean
    Public MustOverride Function GetSearchHistory() As IDataReader
    Public MustOverride Function GetSearchHistoryByModuleId(ByVal ModuleId As Integer) As IDataReader
    Public MustOverride Function GetSearchHistoryBySearchId(ByVal SearchId As Integer) As IDataReader
    Public MustOverride Function GetSearchHistoryByUserId(ByVal UserId As Integer) As IDataReader
    Public MustOverride Sub UpdateSearchHistory(ByVal SearchId As Integer, ByVal ModuleId As Integer, ByVal UserId As Integer, ByVal SearchText As String)
    ''' <summary>
    ''' TwitterController describes this call as returning the module's saved texts that contain
    ''' SearchText.
    ''' </summary>
    Public MustOverride Function GetSearchHistoryByModuleIdLike(ByVal ModuleId As Integer, ByVal SearchText As String) As IDataReader

#End Region

End Class
