-- Stand-in for the DotNetNuke host's database (MariaDB plays SQL Server): the database, its user
-- and the host's tables that place the modules on the tabs, with tab 1 seeded.
CREATE DATABASE IF NOT EXISTS qualaria;
CREATE USER IF NOT EXISTS 'qualaria'@'localhost' IDENTIFIED BY 'qualaria';
GRANT ALL ON qualaria.* TO 'qualaria'@'localhost';
USE qualaria;
CREATE TABLE IF NOT EXISTS Portals (PortalId INT PRIMARY KEY, PortalName VARCHAR(100));
CREATE TABLE IF NOT EXISTS Tabs (TabId INT PRIMARY KEY, PortalId INT NOT NULL, TabName VARCHAR(100));
CREATE TABLE IF NOT EXISTS Modules (ModuleId INT PRIMARY KEY, PortalId INT NOT NULL, ModuleTitle VARCHAR(100));
CREATE TABLE IF NOT EXISTS TabModules (TabModuleId INT PRIMARY KEY, TabId INT NOT NULL, ModuleId INT NOT NULL);
CREATE TABLE IF NOT EXISTS ModuleControls (ModuleId INT, ControlKey VARCHAR(50), ControlSrc VARCHAR(255) NOT NULL, PRIMARY KEY (ModuleId, ControlKey));
REPLACE INTO Portals VALUES (0, 'Site');
REPLACE INTO Tabs VALUES (1, 0, 'Home');
REPLACE INTO Modules VALUES (1, 0, 'Twitter'), (2, 0, 'FeedHandler');
REPLACE INTO TabModules VALUES (1, 1, 1), (2, 1, 2);
REPLACE INTO ModuleControls VALUES (1, '', 'DesktopModules/WnsModules/Twitter/ViewRSS.ascx'),
  (1, 'Edit', 'DesktopModules/WnsModules/Twitter/EditTwitterView.ascx'),
  (2, 'EditRule', 'DesktopModules/WnsModules/FeedHandler/EditRule.ascx');
-- The control with key p_ControlKey ('' for the view) of each module on the tab (only p_ModuleId where given).
CREATE OR REPLACE PROCEDURE host_GetTabModuleControls(p_TabId INT, p_ModuleId INT, p_ControlKey VARCHAR(50))
  SELECT tm.TabModuleId, tm.TabId, m.ModuleId, m.PortalId, c.ControlSrc
  FROM TabModules tm JOIN Modules m ON m.ModuleId = tm.ModuleId JOIN ModuleControls c ON c.ModuleId = m.ModuleId
  WHERE tm.TabId = p_TabId AND (p_ModuleId IS NULL OR m.ModuleId = p_ModuleId) AND c.ControlKey = p_ControlKey
  ORDER BY tm.TabModuleId;
CREATE OR REPLACE PROCEDURE host_GetTabModules(p_TabId INT)
  SELECT m.ModuleId, m.ModuleTitle FROM TabModules tm JOIN Modules m ON m.ModuleId = tm.ModuleId
  WHERE tm.TabId = p_TabId ORDER BY tm.TabModuleId;
