Option Explicit On
Option Strict On

Imports DotNetNuke
Imports System.Xml.Serialization
Imports System.Web.Caching
Imports System.Collections.Generic
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Services.Exceptions

''' <summary>
''' One feed row. Unset integers hold Null.NullInteger and unset strings hold Null.NullString.
''' FeedModuleId points to a site module producing the feed, and FeedImportUrl to an external
''' source.
''' </summary>
Public Class FeedInfo

    Implements IFeedInfo

#Region " Declarations (fields, properties) "

    Private p_FeedId As Integer = Null.NullInteger
    Private p_FeedName As String = Null.NullString
    Private p_FeedModuleId As Integer = Null.NullInteger
    Private p_FeedImportUrl As String = Null.NullString
    Private p_ModuleId As Integer = Null.NullInteger
    Private p_FeedUrl As String = Null.NullString

    Public Property FeedName() As String Implements IFeedInfo.FeedName
        Get
            Return p_FeedName
        End Get
        Set(ByVal value As String)
            p_FeedName = value
        End Set
    End Property

    Public Property FeedId() As Integer Implements IFeedIdInfo.FeedId
        Get
            Return p_FeedId
        End Get
        Set(ByVal Value As Integer)
            p_FeedId = Value
        End Set
    End Property

    Public Property FeedModuleId() As Integer Implements IFeedInfo.FeedModuleId
        Get
            Return p_FeedModuleId
        End Get
        Set(ByVal Value As Integer)
            p_FeedModuleId = Value
        End Set
    End Property

    Public Property FeedImportUrl() As String Implements IFeedInfo.FeedImportUrl
        Get
            Return p_FeedImportUrl
        End Get
        Set(ByVal Value As String)
            p_FeedImportUrl = Value
        End Set
    End Property

    Public Property ModuleId() As Integer Implements IFeedInfo.ModuleId
        Get
            Return p_ModuleId
        End Get
        Set(ByVal Value As Integer)
            p_ModuleId = Value
        End Set
    End Property

    Public Property FeedUrl() As String Implements IFeedBasicInfo.FeedUrl
        Get
            Return p_FeedUrl
        End Get
        Set(ByVal Value As String)
            p_FeedUrl = Value
        End Set
    End Property

#End Region

End Class

''' <summary>
''' List of feeds built from a data reader by Fill.
''' </summary>
Public NotInheritable Class FeedInfoCollection

    Inherits List(Of FeedInfo)

#Region " Constructors "

    ''' <summary>Initializes a new instance of the Collection class with a specified capacity.</summary>
    ''' <param name="capacity">The number of elements that the new list can initially store.</param>
    Public Sub New(ByVal capacity As Integer)
        MyBase.New(capacity)
    End Sub

    ''' <summary>Initializes a new instance of the Collection class that contains elements copied from the specified collection.</summary>
    ''' <param name="collection">The collection whose elements are copied to the new collection.</param>
    Public Sub New(ByVal collection As IEnumerable(Of FeedInfo))
        MyBase.New(collection)
    End Sub

    Public Sub New()
        ' nothing to do here
    End Sub

#End Region

#Region " Public Methods "

    ''' <summary>
    ''' Adds one FeedInfo per row and always closes the reader, even on failure. Errors are
    ''' logged rather than thrown, so a failing row leaves only the rows before it in the
    ''' collection, and an empty reader leaves it empty.
    ''' </summary>
    Public Sub Fill(ByVal dr As IDataReader)
        Try
            While dr.Read()
                ' fill business object
                Dim fi As New FeedInfo()
                ' A NULL column comes back as DBNull.Value, not Nothing. Its ToString is
                ' empty, so string columns get an empty string, and a NULL feed_module_id
                ' is skipped and keeps Null.NullInteger.
                If dr.Item("feed_id") IsNot Nothing Then _
                    fi.FeedId = Integer.Parse(dr.Item("feed_id").ToString(), Globalization.NumberStyles.Integer)
                If dr.Item("feed_name") IsNot Nothing Then _
                    fi.FeedName = dr.Item("feed_name").ToString()
                If dr.Item("module_id") IsNot Nothing Then _
                    fi.ModuleId = Integer.Parse(dr.Item("module_id").ToString(), Globalization.NumberStyles.Integer)
                If Not IsDBNull(dr.Item("feed_module_id")) Then _
                    fi.FeedModuleId = Integer.Parse(dr.Item("feed_module_id").ToString(), Globalization.NumberStyles.Integer)
                If dr.Item("feed_import_url") IsNot Nothing Then _
                    fi.FeedImportUrl = dr.Item("feed_import_url").ToString()
                If dr.Item("feed_url") IsNot Nothing Then _
                    fi.FeedUrl = dr.Item("feed_url").ToString()
                ' add to collection
                Me.Add(fi)
            End While
        Catch exc As Exception
            LogException(exc)
        Finally
            ' close datareader
            If Not dr.IsClosed Then
                dr.Close()
            End If
        End Try
    End Sub

#End Region

End Class

''' <summary>
''' Column names read by Fill. Keep these in step with the stored procedure results and the
''' literals in Fill.
''' </summary>
Public NotInheritable Class FeedInfoMembers

#Region " Constants "

    Public Const FeedIdField As String = "feed_id"
    Public Const FeedNameField As String = "feed_name"
    Public Const ModuleIdField As String = "module_id"
    Public Const FeedModuleIdField As String = "feed_module_id"
    Public Const FeedImportUrlField As String = "feed_import_url"
    Public Const FeedUrlField As String = "feed_url"

#End Region

End Class
