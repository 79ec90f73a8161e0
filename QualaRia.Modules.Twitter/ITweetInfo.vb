Imports System

''' <summary>
''' Author uses the concrete AuthorInfo class, not the IAuthorInfo interface.
''' </summary>
Public Interface ITweetInfo
    Property Author() As AuthorInfo
    Property Id() As String
    Property Image() As String
    Property Link() As String
    Property Published() As DateTime
    Property Title() As String
End Interface
