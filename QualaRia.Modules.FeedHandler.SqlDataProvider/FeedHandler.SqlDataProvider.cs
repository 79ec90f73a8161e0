/*
 * Reads the default "data" provider's settings from the DotNetNuke provider configuration once, in
 * the constructor, and then runs each feed and feed-rule operation as a stored procedure through
 * SqlHelper. Each call builds the procedure name from the database owner, the object qualifier
 * (which already ends with the "wns_xfh_" prefix) and an operation name. Arguments are passed by
 * position, so their order must match the procedure's parameters. Read methods hand back an
 * IDataReader, add methods convert the scalar result to an int, and update and delete return
 * nothing.
 */
namespace QualaRia.Modules.FeedHandler
{
    using System;
    using System.Data;
    using System.Configuration;
    using DotNetNuke;
    using DotNetNuke.Common.Utilities;
    using Microsoft.ApplicationBlocks.Data;

    /// <summary>
    /// Overrides the feed and feed-rule members of DataProvider with SQL Server stored procedure
    /// calls; all naming state is fixed after construction.
    /// </summary>
    public class SqlDataProvider : DataProvider
    {
        private const string ProviderType = "data";
        private DotNetNuke.Framework.Providers.ProviderConfiguration p_providerConfiguration;
        private string p_connectionString;
        private string p_providerPath;
        private string p_objectQualifier;
        private string p_databaseOwner;
        private const string c_ConnectionStringName = "connectionStringName";
        private const string c_ConnectionString = "connectionString";
        private const string c_ProviderPath = "providerPath";
        private const string c_ObjectQualifier = "objectQualifier";
        private const string c_Underscore = "_";
        private const string c_DatabaseOwner = "databaseOwner";
        private const string c_Period = ".";
        /// <summary>
        /// Appended to the qualifier in the constructor, so it sits between the qualifier and every
        /// operation name below.
        /// </summary>
        private const string c_SProc_Prefix = "wns_xfh_";
        private const string c_GetFeed = "GetFeed";
        private const string c_GetFeeds = "GetFeeds";
        private const string c_AddFeed = "AddFeed";
        private const string c_UpdateFeed = "UpdateFeed";
        private const string c_DeleteFeed = "DeleteFeed";
        private const string c_GetFeedRule = "GetFeedRule";
        private const string c_GetFeedRules = "GetFeedRules";
        private const string c_AddFeedRule = "AddFeedRule";
        private const string c_UpdateFeedRule = "UpdateFeedRule";
        private const string c_DeleteFeedRule = "DeleteFeedRule";
        private const string c_GetModuleIds = "GetModuleIds";

        public SqlDataProvider()
        {
            p_providerConfiguration = DotNetNuke.Framework.Providers.ProviderConfiguration.GetProviderConfiguration(ProviderType);
            p_connectionString = string.Empty;
            p_providerPath = string.Empty;
            p_objectQualifier = string.Empty;
            p_databaseOwner = string.Empty;
            var objProvider = (DotNetNuke.Framework.Providers.Provider)p_providerConfiguration.Providers[p_providerConfiguration.DefaultProvider];
            // An app setting named by the connectionStringName attribute wins. If that attribute
            // or the setting it names is empty, the inline connectionString attribute is used
            // instead.
            if (!string.IsNullOrEmpty(objProvider.Attributes[c_ConnectionStringName]) && !string.IsNullOrEmpty(System.Configuration.ConfigurationManager.AppSettings[objProvider.Attributes[c_ConnectionStringName]]))
            {
                p_connectionString = System.Configuration.ConfigurationManager.AppSettings[objProvider.Attributes[c_ConnectionStringName]];
            }
            else
            {
                p_connectionString = objProvider.Attributes[c_ConnectionString];
            }
            p_providerPath = objProvider.Attributes[c_ProviderPath];
            p_objectQualifier = objProvider.Attributes[c_ObjectQualifier];
            // The underscore is added only to a non-empty qualifier. For example, "dnn" becomes
            // "dnn_wns_xfh_", while an empty qualifier leaves just "wns_xfh_".
            if (!string.IsNullOrEmpty(p_objectQualifier) && !p_objectQualifier.EndsWith(c_Underscore))
            {
                p_objectQualifier += c_Underscore;
            }
            p_objectQualifier += c_SProc_Prefix;
            p_databaseOwner = objProvider.Attributes[c_DatabaseOwner];
            // A non-empty owner gets a trailing period, so "dbo" gives names like
            // "dbo.dnn_wns_xfh_AddFeed". An empty owner leaves the name starting at the qualifier.
            if (!string.IsNullOrEmpty(p_databaseOwner) && !p_databaseOwner.EndsWith(c_Period))
            {
                p_databaseOwner += c_Period;
            }
        }

        public string ConnectionString
        {
            get
            {
                return p_connectionString;
            }
        }

        public string ProviderPath
        {
            get
            {
                return p_providerPath;
            }
        }

        public string ObjectQualifier
        {
            get
            {
                return p_objectQualifier;
            }
        }

        public string DatabaseOwner
        {
            get
            {
                return p_databaseOwner;
            }
        }

        /// <summary>
        /// Of the string arguments, only FeedUrl goes through GetNull; FeedName and FeedImportURL
        /// are sent as given. The procedure's scalar result is turned into an int by
        /// Convert.ToInt32.
        /// </summary>
        public override int AddFeed(int ModuleId, string FeedName, int FeedModuleId, string FeedImportURL, string FeedUrl)
        {
            return Convert.ToInt32(SqlHelper.ExecuteScalar(ConnectionString, DatabaseOwner + ObjectQualifier + c_AddFeed, ModuleId, FeedName, FeedModuleId, FeedImportURL, GetNull(FeedUrl)));
        }

        /// <summary>
        /// All three strings go through GetNull, so each may reach the procedure as DBNull.
        /// </summary>
        public override int AddFeedRule(int FeedId, string RuleName, string LookFor, string ReplaceWith)
        {
            return Convert.ToInt32(SqlHelper.ExecuteScalar(ConnectionString, DatabaseOwner + ObjectQualifier + c_AddFeedRule, FeedId, GetNull(RuleName), GetNull(LookFor), GetNull(ReplaceWith)));
        }

        public override void DeleteFeed(int FeedId)
        {
            SqlHelper.ExecuteNonQuery(ConnectionString, DatabaseOwner + ObjectQualifier + c_DeleteFeed, FeedId);
        }

        public override void DeleteFeedRule(int RuleId)
        {
            SqlHelper.ExecuteNonQuery(ConnectionString, DatabaseOwner + ObjectQualifier + c_DeleteFeedRule, RuleId);
        }

        /// <summary>
        /// The caller owns the returned reader and must close it to release the connection it keeps
        /// open.
        /// </summary>
        public override IDataReader GetFeed(int FeedId)
        {
            return SqlHelper.ExecuteReader(ConnectionString, DatabaseOwner + ObjectQualifier + c_GetFeed, FeedId);
        }

        public override IDataReader GetFeedRule(int RuleId)
        {
            return SqlHelper.ExecuteReader(ConnectionString, DatabaseOwner + ObjectQualifier + c_GetFeedRule, RuleId);
        }

        public override IDataReader GetFeedRules(int FeedId)
        {
            return SqlHelper.ExecuteReader(ConnectionString, DatabaseOwner + ObjectQualifier + c_GetFeedRules, FeedId);
        }

        public override IDataReader GetFeeds(int ModuleId)
        {
            return SqlHelper.ExecuteReader(ConnectionString, DatabaseOwner + ObjectQualifier + c_GetFeeds, ModuleId);
        }

        /// <summary>
        /// Unlike AddFeed, no argument here goes through GetNull, so FeedUrl is passed exactly as
        /// received.
        /// </summary>
        public override void UpdateFeed(int FeedId, int ModuleId, string FeedName, int FeedModuleId, string FeedImportURL, string FeedUrl)
        {
            SqlHelper.ExecuteNonQuery(ConnectionString, DatabaseOwner + ObjectQualifier + c_UpdateFeed, FeedId, ModuleId, FeedName, FeedModuleId, FeedImportURL, FeedUrl);
        }

        /// <summary>
        /// The argument order (RuleId, FeedId, then the three strings) must match the
        /// UpdateFeedRule procedure's parameter order.
        /// </summary>
        public override void UpdateFeedRule(int RuleId, int FeedId, string RuleName, string LookFor, string ReplaceWith)
        {
            SqlHelper.ExecuteNonQuery(ConnectionString, DatabaseOwner + ObjectQualifier + c_UpdateFeedRule, RuleId, FeedId, RuleName, LookFor, ReplaceWith);
        }

        /// <summary>
        /// Returns a reader in the same way as the other Get methods, keyed by ModuleId.
        /// </summary>
        public override IDataReader GetModuleIds(int ModuleId)
        {
            return SqlHelper.ExecuteReader(ConnectionString, DatabaseOwner + ObjectQualifier + c_GetModuleIds, ModuleId);
        }

        /// <summary>
        /// Delegates to DotNetNuke's Null.GetNull with DBNull.Value as the replacement. A value
        /// that helper treats as null is therefore sent to SQL as DBNull, and any other value
        /// passes through unchanged.
        /// </summary>
        private object GetNull(object Field)
        {
            return DotNetNuke.Common.Utilities.Null.GetNull(Field, DBNull.Value);
        }
    }
}
