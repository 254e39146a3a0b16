-- Stand-in for the host's set catalogue on a server (MariaDB), created afresh. Dates are numbers
-- (OLE Automation dates); TreeTable holds the catalogue's tree (TreeID 1) and the trees of the
-- published views listed in QDVPublishedDatabases.
DROP TABLE IF EXISTS `Groups`, xTendedFieldData, FieldNames, SettingsTable, TreeTable, GlobalVars, QDVPublishedDatabases;
CREATE TABLE `Groups` (RowID INT AUTO_INCREMENT PRIMARY KEY, Reference VARCHAR(50), Description VARCHAR(255), Manufacturer VARCHAR(100), UserDefinedField VARCHAR(100), Family VARCHAR(100), TreePath VARCHAR(255), ArticleDate DOUBLE, KeepDepths INT NOT NULL, SetImage MEDIUMBLOB);
CREATE TABLE xTendedFieldData (RowID INT AUTO_INCREMENT PRIMARY KEY, IDInGroups INT, FieldName VARCHAR(50), FieldValue VARCHAR(255));
CREATE TABLE FieldNames (RowID INT AUTO_INCREMENT PRIMARY KEY, FieldName VARCHAR(50), Caption VARCHAR(100), ColumnXLFormula VARCHAR(255));
CREATE TABLE SettingsTable (RowID INT AUTO_INCREMENT PRIMARY KEY, SettingName VARCHAR(50), SettingValue VARCHAR(255));
CREATE TABLE TreeTable (RowID INT AUTO_INCREMENT PRIMARY KEY, TreeID INT NOT NULL DEFAULT 1, NodePath VARCHAR(255), Caption VARCHAR(100), UNIQUE KEY (TreeID, NodePath));
CREATE TABLE GlobalVars (RowID INT AUTO_INCREMENT PRIMARY KEY, VarName VARCHAR(50) UNIQUE, VarValue VARCHAR(255));
CREATE TABLE QDVPublishedDatabases (RowID INT AUTO_INCREMENT PRIMARY KEY, name VARCHAR(100) NOT NULL UNIQUE, TreeID INT NOT NULL);
