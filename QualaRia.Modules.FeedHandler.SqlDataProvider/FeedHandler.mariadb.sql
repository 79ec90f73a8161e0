-- The FeedHandler's schema on MariaDB: its feeds and rules, and the wns_xfh_ procedures that
-- FeedHandler.SqlDataProvider.cs calls, each taking its values in the order the provider passes them.
CREATE TABLE IF NOT EXISTS wns_xfh_feeds (
  feed_id INT AUTO_INCREMENT PRIMARY KEY,
  module_id INT NOT NULL,
  feed_name VARCHAR(255) NOT NULL,
  feed_module_id INT NOT NULL DEFAULT -1,
  feed_import_url VARCHAR(2000) NULL,
  feed_url VARCHAR(2000) NULL);
CREATE TABLE IF NOT EXISTS wns_xfh_rules (
  rule_id INT AUTO_INCREMENT PRIMARY KEY,
  feed_id INT NOT NULL,
  rule_name VARCHAR(255) NULL,
  look_for TEXT NULL,
  replace_with TEXT NULL);
CREATE OR REPLACE PROCEDURE wns_xfh_GetFeed(p_FeedId INT)
  SELECT feed_id, feed_name, module_id, feed_module_id, feed_import_url, feed_url FROM wns_xfh_feeds WHERE feed_id = p_FeedId;
CREATE OR REPLACE PROCEDURE wns_xfh_GetFeeds(p_ModuleId INT)
  SELECT feed_id, feed_name, module_id, feed_module_id, feed_import_url, feed_url FROM wns_xfh_feeds WHERE module_id = p_ModuleId ORDER BY feed_id;
CREATE OR REPLACE PROCEDURE wns_xfh_AddFeed(p_ModuleId INT, p_FeedName VARCHAR(255), p_FeedModuleId INT, p_FeedImportUrl VARCHAR(2000), p_FeedUrl VARCHAR(2000))
  INSERT INTO wns_xfh_feeds (module_id, feed_name, feed_module_id, feed_import_url, feed_url)
  VALUES (p_ModuleId, p_FeedName, p_FeedModuleId, p_FeedImportUrl, p_FeedUrl) RETURNING feed_id;
CREATE OR REPLACE PROCEDURE wns_xfh_UpdateFeed(p_FeedId INT, p_ModuleId INT, p_FeedName VARCHAR(255), p_FeedModuleId INT, p_FeedImportUrl VARCHAR(2000), p_FeedUrl VARCHAR(2000))
  UPDATE wns_xfh_feeds SET module_id = p_ModuleId, feed_name = p_FeedName, feed_module_id = p_FeedModuleId,
    feed_import_url = p_FeedImportUrl, feed_url = p_FeedUrl WHERE feed_id = p_FeedId;
CREATE OR REPLACE PROCEDURE wns_xfh_DeleteFeed(p_FeedId INT)
  DELETE f, r FROM wns_xfh_feeds f LEFT JOIN wns_xfh_rules r ON r.feed_id = f.feed_id WHERE f.feed_id = p_FeedId;
CREATE OR REPLACE PROCEDURE wns_xfh_GetFeedRule(p_RuleId INT)
  SELECT rule_id, feed_id, rule_name, look_for, replace_with FROM wns_xfh_rules WHERE rule_id = p_RuleId;
CREATE OR REPLACE PROCEDURE wns_xfh_GetFeedRules(p_FeedId INT)
  SELECT rule_id, feed_id, rule_name, look_for, replace_with FROM wns_xfh_rules WHERE feed_id = p_FeedId ORDER BY rule_id;
CREATE OR REPLACE PROCEDURE wns_xfh_AddFeedRule(p_FeedId INT, p_RuleName VARCHAR(255), p_LookFor TEXT, p_ReplaceWith TEXT)
  INSERT INTO wns_xfh_rules (feed_id, rule_name, look_for, replace_with) VALUES (p_FeedId, p_RuleName, p_LookFor, p_ReplaceWith) RETURNING rule_id;
CREATE OR REPLACE PROCEDURE wns_xfh_UpdateFeedRule(p_RuleId INT, p_FeedId INT, p_RuleName VARCHAR(255), p_LookFor TEXT, p_ReplaceWith TEXT)
  UPDATE wns_xfh_rules SET feed_id = p_FeedId, rule_name = p_RuleName, look_for = p_LookFor, replace_with = p_ReplaceWith WHERE rule_id = p_RuleId;
CREATE OR REPLACE PROCEDURE wns_xfh_DeleteFeedRule(p_RuleId INT)
  DELETE FROM wns_xfh_rules WHERE rule_id = p_RuleId;
-- ModuleId, TabId and PortalId of the module, from the host's tables.
CREATE OR REPLACE PROCEDURE wns_xfh_GetModuleIds(p_ModuleId INT)
  SELECT tm.ModuleId, tm.TabId, m.PortalId FROM TabModules tm JOIN Modules m ON m.ModuleId = tm.ModuleId
  WHERE tm.ModuleId = p_ModuleId ORDER BY tm.TabModuleId;
