''' <summary>
''' Declares the properties of a search record: its id, module id, user id and searched text.
''' </summary>
Public Interface ISearchHistoryInfo
    Property SearchId() As Integer
    Property ModuleId() As Integer
    Property UserId() As Integer
    Property SearchText() As String
End Interface
