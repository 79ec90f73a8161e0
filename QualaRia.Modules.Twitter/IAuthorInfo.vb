''' <summary>
''' Contract for an author, holding a name and a URI as read-write strings.
''' </summary>
Public Interface IAuthorInfo
    Property Name() As String
    Property Uri() As String
End Interface
