-- The Twitter module's schema on MariaDB: its search history, and the dnntweet_ procedures that
-- SqlDataProvider.vb calls, each taking its values in the order the provider passes them.
CREATE TABLE IF NOT EXISTS dnntweet_SearchHistory (
  SearchId INT AUTO_INCREMENT PRIMARY KEY,
  ModuleId INT NOT NULL,
  UserId INT NOT NULL,
  SearchText VARCHAR(255) NOT NULL);
CREATE OR REPLACE PROCEDURE dnntweet_AddSearchHistory(p_ModuleId INT, p_UserId INT, p_SearchText VARCHAR(255))
  INSERT INTO dnntweet_SearchHistory (ModuleId, UserId, SearchText) VALUES (p_ModuleId, p_UserId, p_SearchText) RETURNING SearchId;
CREATE OR REPLACE PROCEDURE dnntweet_UpdateSearchHistory(p_SearchId INT, p_ModuleId INT, p_UserId INT, p_SearchText VARCHAR(255))
  UPDATE dnntweet_SearchHistory SET ModuleId = p_ModuleId, UserId = p_UserId, SearchText = p_SearchText WHERE SearchId = p_SearchId;
CREATE OR REPLACE PROCEDURE dnntweet_DoesSearchHistoryExist(p_UserId INT, p_SearchText VARCHAR(255))
  SELECT EXISTS (SELECT 1 FROM dnntweet_SearchHistory WHERE UserId = p_UserId AND SearchText = p_SearchText);
CREATE OR REPLACE PROCEDURE dnntweet_DeleteSearchHistory(p_SearchId INT)
  DELETE FROM dnntweet_SearchHistory WHERE SearchId = p_SearchId;
CREATE OR REPLACE PROCEDURE dnntweet_GetSearchHistory()
  SELECT SearchId, ModuleId, UserId, SearchText FROM dnntweet_SearchHistory ORDER BY SearchId;
CREATE OR REPLACE PROCEDURE dnntweet_GetSearchHistoryByUserId(p_UserId INT)
  SELECT SearchId, ModuleId, UserId, SearchText FROM dnntweet_SearchHistory WHERE UserId = p_UserId ORDER BY SearchId;
CREATE OR REPLACE PROCEDURE dnntweet_GetSearchHistoryByModuleId(p_ModuleId INT)
  SELECT SearchId, ModuleId, UserId, SearchText FROM dnntweet_SearchHistory WHERE ModuleId = p_ModuleId ORDER BY SearchId;
CREATE OR REPLACE PROCEDURE dnntweet_GetSearchHistoryBySearchId(p_SearchId INT)
  SELECT SearchId, ModuleId, UserId, SearchText FROM dnntweet_SearchHistory WHERE SearchId = p_SearchId;
-- The module's rows whose SearchText contains the text given.
CREATE OR REPLACE PROCEDURE dnntweet_GetSearchHistoryByModuleIdLike(p_ModuleId INT, p_SearchText VARCHAR(255))
  SELECT SearchId, ModuleId, UserId, SearchText FROM dnntweet_SearchHistory
  WHERE ModuleId = p_ModuleId AND INSTR(SearchText, p_SearchText) > 0 ORDER BY SearchId;
