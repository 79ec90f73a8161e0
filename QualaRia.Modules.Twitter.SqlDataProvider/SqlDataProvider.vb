' Runs search-history reads and writes for a DNN module against SQL Server through stored
' procedures. At construction it reads the default "data" provider's attributes and stores the
' connection string, owner and name prefix in private fields, which the read-only properties
' expose. Each public override joins owner, qualifier and a procedure-name constant into a full
' procedure name. It then hands that name and its arguments to SqlHelper, returning a scalar,
' nothing, or an open data reader.
#Region " Data Provider "

Public Class SqlDataProvider
    Inherits DataProvider


#Region " Private Members "

    Private Const ProviderType As String = "data"
    ''' <summary>
    ''' Field initializers run before the body of Sub New, so the configuration is already loaded
    ''' when the constructor reads it.
    ''' </summary>
    Private p_providerConfiguration As DotNetNuke.Framework.Providers.ProviderConfiguration = DotNetNuke.Framework.Providers.ProviderConfiguration.GetProviderConfiguration(ProviderType)
    Private p_connectionString As String = String.Empty
    Private p_providerPath As String = String.Empty
    Private p_objectQualifier As String = String.Empty
    Private p_databaseOwner As String = String.Empty

#End Region

#Region " Constructor "


    Public Sub New()
        ' If the default provider entry is not a Provider, DirectCast throws; if the entry is
        ' missing, the attribute lookups below fail on Nothing.
        Dim objProvider As DotNetNuke.Framework.Providers.Provider = _
            DirectCast(p_providerConfiguration.Providers(p_providerConfiguration.DefaultProvider), _
            DotNetNuke.Framework.Providers.Provider)
        ' The connectionStringName attribute is used as a key into appSettings, and only when both
        ' that attribute and the setting it names are non-empty. Otherwise the connectionString
        ' attribute is read directly.
        If ((Not String.IsNullOrEmpty(objProvider.Attributes(c_ConnectionStringName))) AndAlso _
            (Not String.IsNullOrEmpty(System.Configuration.ConfigurationManager.AppSettings(objProvider.Attributes(c_ConnectionStringName))))) Then
            p_connectionString = System.Configuration.ConfigurationManager.AppSettings(objProvider.Attributes(c_ConnectionStringName))
        Else
            p_connectionString = objProvider.Attributes(c_ConnectionString)
        End If

        p_providerPath = objProvider.Attributes(c_ProviderPath)
        p_objectQualifier = objProvider.Attributes(c_ObjectQualifier)
        ' A trailing underscore is added only to a non-empty qualifier, so "dnn" becomes "dnn_",
        ' "dnn_" is unchanged, and an empty value stays empty.
        If (Not String.IsNullOrEmpty(p_objectQualifier) AndAlso Not (p_objectQualifier.EndsWith(c_Underscore))) Then
            p_objectQualifier = p_objectQualifier & c_Underscore
        End If
        ' The module prefix is always appended, so ObjectQualifier is "dnn_dnntweet_" for
        ' qualifier "dnn" and "dnntweet_" when none is configured. The property therefore never
        ' returns the raw configured value.
        p_objectQualifier = p_objectQualifier & c_SProc_Prefix
        p_databaseOwner = objProvider.Attributes(c_DatabaseOwner)
        ' A non-empty owner gets a trailing period ("dbo" becomes "dbo."), so it can be placed
        ' directly before the qualifier.
        If (Not String.IsNullOrEmpty(p_databaseOwner) AndAlso Not (p_databaseOwner.EndsWith(c_Period))) Then
            p_databaseOwner = p_databaseOwner & c_Period
        End If
    End Sub

#End Region

#Region " Public Properties "

    Public ReadOnly Property ConnectionString() As String
        Get
            Return p_connectionString
        End Get
    End Property

    Public ReadOnly Property ProviderPath() As String
        Get
            Return p_providerPath
        End Get
    End Property

    Public ReadOnly Property ObjectQualifier() As String
        Get
            Return p_objectQualifier
        End Get
    End Property

    Public ReadOnly Property DatabaseOwner() As String
        Get
            Return p_databaseOwner
        End Get
    End Property

#End Region

#Region " Public Methods "

    Public Overrides Function AddSearchHistory(ByVal ModuleId As Integer, ByVal UserId As Integer, ByVal SearchText As String) As Integer

        Dim strConnection As String = ConnectionString
        ' With owner "dbo" and qualifier "dnn", this gives "dbo.dnn_dnntweet_AddSearchHistory".
        Dim strProcedure As String = DatabaseOwner & ObjectQualifier & c_AddSearchHistory
        ' SqlHelper assigns array values to the procedure's parameters by position, so this order
        ' must match the procedure's parameter order.
        Dim arrParams As Object() = {ModuleId, UserId, SearchText}

        ' An empty result (Nothing) converts to 0, but a DBNull scalar makes CType throw.
        Dim intResult As Integer = CType(Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteScalar(strConnection, strProcedure, arrParams), Integer)

        Return intResult

    End Function

    Public Overrides Sub DeleteSearchHistory(ByVal SearchId As Integer)

        Dim strConnection As String = ConnectionString
        Dim strProcedure As String = DatabaseOwner & ObjectQualifier & c_DeleteSearchHistory
        Dim arrParams As Object() = {SearchId}

        Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteNonQuery(strConnection, strProcedure, arrParams)

    End Sub

    Public Overrides Function DoesSearchHistoryExist(ByVal UserId As Integer, ByVal SearchText As String) As Boolean

        Dim strConnection As String = ConnectionString
        Dim strProcedure As String = DatabaseOwner & ObjectQualifier & c_DoesSearchHistoryExist
        Dim arrParams As Object() = {UserId, SearchText}

        ' A missing scalar converts to False; a numeric scalar converts as nonzero being True.
        Dim blnResult As Boolean = CType(Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteScalar(strConnection, strProcedure, arrParams), Boolean)

        Return blnResult

    End Function

    ''' <summary>
    ''' Takes no parameters, so it uses the ExecuteReader overload without a parameter array. The
    ''' caller must close or dispose the returned reader to release its connection.
    ''' </summary>
    Public Overrides Function GetSearchHistory() As System.Data.IDataReader

        Return Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteReader(ConnectionString, DatabaseOwner & ObjectQualifier & c_GetSearchHistory)

    End Function

    Public Overrides Function GetSearchHistoryByModuleId(ByVal ModuleId As Integer) As System.Data.IDataReader

        Dim strConnection As String = ConnectionString
        Dim strProcedure As String = DatabaseOwner & ObjectQualifier & c_GetSearchHistoryByModuleId
        Dim arrParams As Object() = {ModuleId}

        Return Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteReader(strConnection, strProcedure, arrParams)

    End Function

    Public Overrides Function GetSearchHistoryBySearchId(ByVal SearchId As Integer) As System.Data.IDataReader

        Dim strConnection As String = ConnectionString
        Dim strProcedure As String = DatabaseOwner & ObjectQualifier & c_GetSearchHistoryBySearchId
        Dim arrParams As Object() = {SearchId}

        Return Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteReader(strConnection, strProcedure, arrParams)

    End Function

    Public Overrides Function GetSearchHistoryByUserId(ByVal UserId As Integer) As System.Data.IDataReader

        Dim strConnection As String = ConnectionString
        Dim strProcedure As String = DatabaseOwner & ObjectQualifier & c_GetSearchHistoryByUserId
        Dim arrParams As Object() = {UserId}

        Return Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteReader(strConnection, strProcedure, arrParams)

    End Function

    Public Overrides Sub UpdateSearchHistory(ByVal SearchId As Integer, ByVal ModuleId As Integer, ByVal UserId As Integer, ByVal SearchText As String)

        Dim strConnection As String = ConnectionString
        Dim strProcedure As String = DatabaseOwner & ObjectQualifier & c_UpdateSearchHistory
        Dim arrParams As Object() = {SearchId, ModuleId, UserId, SearchText}

        Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteNonQuery(strConnection, strProcedure, arrParams)

    End Sub

    ''' <summary>
    ''' SearchText is passed unchanged; no wildcard characters are added here.
    ''' </summary>
    Public Overrides Function GetSearchHistoryByModuleIdLike(ByVal ModuleId As Integer, ByVal SearchText As String) As System.Data.IDataReader

        Dim strConnection As String = ConnectionString
        Dim strProcedure As String = DatabaseOwner & ObjectQualifier & c_GetSearchHistoryByModuleIdLike
        Dim arrParams As Object() = {ModuleId, SearchText}

        Return Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteReader(strConnection, strProcedure, arrParams)

    End Function

#End Region

#Region " Private Methods "

    ''' <summary>
    ''' Turns DNN's Null sentinel values into DBNull.Value, so they can be sent to SQL as database
    ''' nulls.
    ''' </summary>
    Private Function GetNull(ByVal Field As Object) As Object
        Return DotNetNuke.Common.Utilities.Null.GetNull(Field, DBNull.Value)
    End Function

#End Region

#Region " Private Constants "

    ''' <summary>
    ''' These are attribute names read from the provider's configuration entry, not values.
    ''' </summary>
    Private Const c_ConnectionStringName As String = "connectionStringName"
    Private Const c_ConnectionString As String = "connectionString"
    Private Const c_ProviderPath As String = "providerPath"
    Private Const c_ObjectQualifier As String = "objectQualifier"
    Private Const c_Underscore As String = "_"
    Private Const c_DatabaseOwner As String = "databaseOwner"
    Private Const c_Period As String = "."
    ''' <summary>
    ''' Inserted between the object qualifier and each procedure-name constant below, so every
    ''' procedure this class calls carries this prefix.
    ''' </summary>
    Private Const c_SProc_Prefix As String = "dnntweet_"

    ''' <summary>
    ''' AddSearchHistory
    ''' </summary>
    Private Const c_AddSearchHistory As String = "AddSearchHistory"

    ''' <summary>
    ''' UpdateSearchHistory
    ''' </summary>
    Private Const c_UpdateSearchHistory As String = "UpdateSearchHistory"

    ''' <summary>
    ''' DoesSearchHistoryExist
    ''' </summary>
    Private Const c_DoesSearchHistoryExist As String = "DoesSearchHistoryExist"

    ''' <summary>
    ''' DeleteSearchHistory
    ''' </summary>
    Private Const c_DeleteSearchHistory As String = "DeleteSearchHistory"

    ''' <summary>
    ''' GetSearchHistoryByUserId
    ''' </summary>
    Private Const c_GetSearchHistoryByUserId As String = "GetSearchHistoryByUserId"

    ''' <summary>
    ''' GetSearchHistoryByModuleId
    ''' </summary>
    Private Const c_GetSearchHistoryByModuleId As String = "GetSearchHistoryByModuleId"

    ''' <summary>
    ''' GetSearchHistoryBySearchId
    ''' </summary>
    Private Const c_GetSearchHistoryBySearchId As String = "GetSearchHistoryBySearchId"

    ''' <summary>
    ''' GetSearchHistory
    ''' </summary>
    Private Const c_GetSearchHistory As String = "GetSearchHistory"

    ''' <summary>
    ''' GetSearchHistoryByModuleIdLike
    ''' </summary>
    Private Const c_GetSearchHistoryByModuleIdLike As String = "GetSearchHistoryByModuleIdLike"

#End Region

End Class
#End Region
