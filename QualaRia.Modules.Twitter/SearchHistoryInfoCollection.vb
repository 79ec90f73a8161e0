' List of search history records that can fill itself from a data reader. Each row becomes one
' record, appended after any items already in the list.
Imports System.Xml.Serialization
Imports System.Globalization
Imports DotNetNuke
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization

Public NotInheritable Class SearchHistoryInfoCollection
    Inherits List(Of SearchHistoryInfo)

#Region " Constructors "

    Public Sub New()

    End Sub

    Public Sub New(ByVal capacity As Integer)
        MyBase.New(capacity)
    End Sub

    Public Sub New(ByVal collection As IEnumerable(Of SearchHistoryInfo))
        MyBase.New(collection)
    End Sub

#End Region

    ''' <summary>
    ''' Each row becomes a new SearchHistoryInfo. If a value fails to parse, the exception is
    ''' logged, that row is dropped and the rows before it stay in the list. The reader is closed
    ''' afterwards either way.
    ''' </summary>
    Public Sub Fill(ByVal dr As System.Data.IDataReader)
        Try
            Do While dr.Read()
                Dim objSearchHistoryInfo As New SearchHistoryInfo
                If Not dr("SearchId") Is Nothing Then objSearchHistoryInfo.SearchId = Integer.Parse(dr("SearchId").ToString, NumberStyles.Integer)
                If Not dr("ModuleId") Is Nothing Then objSearchHistoryInfo.ModuleId = Integer.Parse(dr("ModuleId").ToString, NumberStyles.Integer)
                If Not dr("UserId") Is Nothing Then objSearchHistoryInfo.UserId = Integer.Parse(dr("UserId").ToString, NumberStyles.Integer)
                If Not dr("SearchText") Is Nothing Then objSearchHistoryInfo.SearchText = dr("SearchText").ToString()

                Me.Add(objSearchHistoryInfo)

            Loop
        Catch ex As Exception
            Exceptions.LogException(ex)
        Finally
            If Not dr.IsClosed Then
                dr.Close()
            End If
        End Try
    End Sub

End Class
