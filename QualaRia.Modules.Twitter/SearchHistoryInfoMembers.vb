''' <summary>
''' Column names of a search history record, the same strings the Fill methods read from the data
''' reader.
''' </summary>
Public NotInheritable Class SearchHistoryInfoMembers

#Region " Constants "

    Public Const SearchIdField As String = "SearchId"
    Public Const ModuleIdField As String = "ModuleId"
    Public Const UserIdField As String = "UserId"
    Public Const SearchTextField As String = "SearchText"

#End Region

End Class
