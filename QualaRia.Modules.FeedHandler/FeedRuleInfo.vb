' Holds one find-and-replace rule of a feed: the text to look for, its replacement, a name, and
' the ids that tie it to a feed. FeedRuleInfoCollection turns data-reader rows into these objects
' through Fill, which also closes the reader. FeedRuleInfoMembers lists the column names that Fill
' reads.
Option Explicit On
Option Strict On

Imports DotNetNuke
Imports System.Xml.Serialization
Imports System.Web.Caching
Imports System.Collections.Generic
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Services.Exceptions

Public Class FeedRuleInfo
    Implements IFeedRuleInfo

#Region " Declarations (fields, properties) "

    ''' <summary>
    ''' Null.NullInteger marks an id that has not been loaded or assigned yet.
    ''' </summary>
    Private p_RuleId As Integer = Null.NullInteger
    Private p_FeedId As Integer = Null.NullInteger
    Private p_RuleName As String = Null.NullString
    Private p_LookFor As String = Null.NullString
    Private p_ReplaceWith As String = Null.NullString

#End Region

#Region " Properties "

    Public Property FeedId() As Integer Implements IFeedIdInfo.FeedId
        Get
            Return p_FeedId
        End Get
        Set(ByVal Value As Integer)
            p_FeedId = Value
        End Set
    End Property

    Public Property LookFor() As String Implements IFeedRuleInfo.LookFor
        Get
            Return p_LookFor
        End Get
        Set(ByVal Value As String)
            p_LookFor = Value
        End Set
    End Property

    Public Property ReplaceWith() As String Implements IFeedRuleInfo.ReplaceWith
        Get
            Return p_ReplaceWith
        End Get
        Set(ByVal Value As String)
            p_ReplaceWith = Value
        End Set
    End Property

    Public Property RuleId() As Integer Implements IFeedRuleInfo.RuleId
        Get
            Return p_RuleId
        End Get
        Set(ByVal Value As Integer)
            p_RuleId = Value
        End Set
    End Property

    ''' <summary>
    ''' RuleName has no Implements clause, so code typed against IFeedRuleInfo cannot reach it.
    ''' </summary>
    Public Property RuleName() As String
        Get
            Return p_RuleName
        End Get
        Set(ByVal value As String)
            p_RuleName = value
        End Set
    End Property

#End Region

End Class

Public NotInheritable Class FeedRuleInfoCollection

    Inherits List(Of FeedRuleInfo)

#Region " Constructors "

    ''' <summary>Initializes a new instance of the Collection class with a specified capacity.</summary>
    ''' <param name="capacity">The number of elements that the new list can initially store.</param>
    Public Sub New(ByVal capacity As Integer)
        MyBase.New(capacity)
    End Sub

    ''' <summary>Initializes a new instance of the Collection class that contains elements copied from the specified collection.</summary>
    ''' <param name="collection">The collection whose elements are copied to the new collection.</param>
    Public Sub New(ByVal collection As IEnumerable(Of FeedRuleInfo))
        MyBase.New(collection)
    End Sub

    Public Sub New()
        ' nothing to do here
    End Sub

#End Region

#Region " Public Methods "

    ''' <summary>
    ''' Reads every remaining row into a new FeedRuleInfo and appends it, keeping the reader's row
    ''' order.
    ''' </summary>
    Public Sub Fill(ByVal dr As IDataReader)
        Try
            While dr.Read()
                ' fill business object
                Dim fi As New FeedRuleInfo()
                ' A NULL column arrives as DBNull.Value, which passes the IsNot Nothing test. Its
                ' ToString is empty, so a NULL text column becomes an empty string, while a NULL
                ' id makes Integer.Parse throw.
                If dr.Item("rule_id") IsNot Nothing Then _
                    fi.RuleId = Integer.Parse(dr.Item("rule_id").ToString(), Globalization.NumberStyles.Integer)
                If dr.Item("feed_id") IsNot Nothing Then _
                    fi.FeedId = Integer.Parse(dr.Item("feed_id").ToString(), Globalization.NumberStyles.Integer)
                If dr.Item("rule_name") IsNot Nothing Then _
                    fi.RuleName = dr.Item("rule_name").ToString()
                If dr.Item("look_for") IsNot Nothing Then _
                    fi.LookFor = dr.Item("look_for").ToString()
                If dr.Item("replace_with") IsNot Nothing Then _
                    fi.ReplaceWith = dr.Item("replace_with").ToString()
                ' add to collection
                Me.Add(fi)
            End While
        Catch exc As Exception
            ' A failure is logged, not rethrown: the collection keeps the rows read before the
            ' failing one, and the caller gets no error.
            LogException(exc)
        Finally
            ' close datareader
            If Not dr.IsClosed Then
                ' The reader is closed here on success and on failure, so callers cannot read from
                ' it after Fill.
                dr.Close()
            End If
        End Try
    End Sub

#End Region

End Class

''' <summary>
''' Column names that match the literal keys used in Fill. Fill does not use these constants, so
''' renaming a column means changing both places.
''' </summary>
Public NotInheritable Class FeedRuleInfoMembers

#Region " Constants "

    Public Const RuleIdField As String = "rule_id"
    Public Const FeedIdField As String = "feed_id"
    Public Const RuleNameField As String = "rule_name"
    Public Const LookForField As String = "look_for"
    Public Const ReplaceWithField As String = "replace_with"

#End Region

End Class
