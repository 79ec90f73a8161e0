Option Explicit On
Option Strict On

Imports DotNetNuke
Imports System.Xml.Serialization
Imports System.Web.Caching
Imports System.Collections.Generic
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Services.Exceptions

''' <summary>
''' Links a module to the portal and tab it sits on.
''' </summary>
Public Class ModuleIdInfo

    Implements IModuleIdInfo

#Region " Declarations (fields, properties) "

    Private p_ModuleId As Integer = Null.NullInteger
    Private p_PortalId As Integer = Null.NullInteger
    Private p_TabId As Integer = Null.NullInteger

    Public Property ModuleId() As Integer Implements IModuleIdInfo.ModuleId
        Get
            Return p_ModuleId
        End Get
        Set(ByVal Value As Integer)
            p_ModuleId = Value
        End Set
    End Property

    Public Property PortalId() As Integer Implements IPortalIdInfo.PortalId
        Get
            Return p_PortalId
        End Get
        Set(ByVal Value As Integer)
            p_PortalId = Value
        End Set
    End Property

    Public Property TabId() As Integer Implements ITabIdInfo.TabId
        Get
            Return p_TabId
        End Get
        Set(ByVal Value As Integer)
            p_TabId = Value
        End Set
    End Property

#End Region

End Class

Public NotInheritable Class ModuleIdInfoCollection

    Inherits List(Of ModuleIdInfo)

#Region " Constructors "

    ''' <summary>Initializes a new instance of the Collection class with a specified capacity.</summary>
    ''' <param name="capacity">The number of elements that the new list can initially store.</param>
    Public Sub New(ByVal capacity As Integer)
        MyBase.New(capacity)
    End Sub

    ''' <summary>Initializes a new instance of the Collection class that contains elements copied from the specified collection.</summary>
    ''' <param name="collection">The collection whose elements are copied to the new collection.</param>
    Public Sub New(ByVal collection As IEnumerable(Of ModuleIdInfo))
        MyBase.New(collection)
    End Sub

    Public Sub New()
        ' nothing to do here
    End Sub

#End Region

#Region " Public Methods "

    ''' <summary>
    ''' Reads the PascalCase columns ModuleId, TabId and PortalId, unlike the lowercase feed
    ''' columns. Errors are logged and the reader is always closed.
    ''' </summary>
    Public Sub Fill(ByVal dr As IDataReader)
        Try
            While dr.Read()
                ' fill business object
                Dim fi As New ModuleIdInfo()
                ' NULL integer columns arrive as DBNull, whose empty string makes
                ' Integer.Parse throw and ends the fill.
                If dr.Item("ModuleId") IsNot Nothing Then _
                    fi.ModuleId = Integer.Parse(dr.Item("ModuleId").ToString(), Globalization.NumberStyles.Integer)
                If dr.Item("TabId") IsNot Nothing Then _
                    fi.TabId = Integer.Parse(dr.Item("TabId").ToString(), Globalization.NumberStyles.Integer)
                If dr.Item("PortalId") IsNot Nothing Then _
                    fi.PortalId = Integer.Parse(dr.Item("PortalId").ToString(), Globalization.NumberStyles.Integer)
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
''' Column names read by Fill.
''' </summary>
Public NotInheritable Class ModuleIdInfoMembers

#Region " Constants "

    Public Const ModuleIdField As String = "ModuleId"
    Public Const TabIdField As String = "TabId"
    Public Const PortalIdField As String = "PortalId"

#End Region

End Class
