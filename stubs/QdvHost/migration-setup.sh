#!/usr/bin/env bash
# Stand-in setup for 005 (MigrateQDVDatabasesToSQLServer): the MariaDB user qdv005 (password qdv005)
# with the target databases qdv005_articles and qdv005_sets (qdv005_test_* for the tests), created
# afresh, and small sample catalogue files to migrate. Run as root, MariaDB running.
# Usage: migration-setup.sh [sample folder, default /tmp/qdv005-samples]
set -euo pipefail
here=$(cd "$(dirname "$0")" && pwd)
samples=${1:-/tmp/qdv005-samples}

mariadb <<'SQL'
CREATE USER IF NOT EXISTS 'qdv005'@'localhost' IDENTIFIED BY 'qdv005';
CREATE USER IF NOT EXISTS 'qdv005'@'127.0.0.1' IDENTIFIED BY 'qdv005';
GRANT ALL ON `qdv005\_%`.* TO 'qdv005'@'localhost', 'qdv005'@'127.0.0.1';
SQL
for kind in Articles Sets; do
  for db in "qdv005_${kind,,}" "qdv005_test_${kind,,}"; do
    mariadb -e "CREATE DATABASE IF NOT EXISTS $db"
    mariadb "$db" < "$here/Catalogue.$kind.mariadb.sql"
  done
done

# catalogue <file> <Articles|Sets> <rows as SQL>
catalogue() {
  rm -f "$samples/$1"
  { cat "$here/Catalogue.$2.sqlite.sql"; echo "$3"; } | sqlite3 "$samples/$1"
}
mkdir -p "$samples"
common="INSERT INTO FieldNames (FieldName, Caption) VALUES ('Reference', 'Reference'), ('Price', 'Unit price');
INSERT INTO SettingsTable (SettingName, SettingValue) VALUES ('Currency', 'EUR');"
catalogue Electrical_1.artdb Articles "$common
INSERT INTO Articles (Reference, Description, Manufacturer, Unit, Price, TreePath, ArticleDate, AlterDate) VALUES
 ('E-100', 'Cable 3G1.5 (old price)', 'Voltix', 'm', 0.80, 'Cables', '2022-01-10 08:00:00', '2022-01-10 08:00:00');
INSERT INTO TreeTable (NodePath, Caption) VALUES ('Cables', 'Cables');"
catalogue Electrical_2.artdb Articles "$common
INSERT INTO Articles (Reference, Description, Manufacturer, Unit, Price, TreePath, ArticleDate, AlterDate) VALUES
 ('E-100', 'Cable 3G1.5', 'Voltix', 'm', 0.95, 'Cables', '2024-03-01 08:00:00', '2024-03-02 09:30:00'),
 ('E-200', 'Socket outlet, flush mounted', 'Voltix', 'pc', 6.40, 'Sockets', '2024-03-01 08:00:00', '2024-03-01 08:00:00');
INSERT INTO ColumnsDataMT (IDInArticles, ColumnName, Amount) VALUES (1, 'Copper', 0.05), (2, 'Plastic', 0.12);
INSERT INTO ColumnsDataWF (IDInArticles, ColumnName, Amount) VALUES (1, 'Electrician', 0.02), (2, 'Electrician', 0.25);
INSERT INTO xTendedFieldData (IDInArticles, FieldName, FieldValue) VALUES (2, 'Colour', 'white');
INSERT INTO TreeTable (NodePath, Caption) VALUES ('Cables', 'Cables'), ('Sockets', 'Sockets');"
catalogue Plumbing.artdb Articles "$common
INSERT INTO Articles (Reference, Description, Manufacturer, Unit, Price, TreePath, ArticleDate, AlterDate) VALUES
 ('P-10', 'Copper pipe 15 mm', 'AquaFlow', 'm', 7.20, 'Pipes', '2024-02-15 10:00:00', '2024-02-15 10:00:00');
INSERT INTO ColumnsDataMT (IDInArticles, ColumnName, Amount) VALUES (1, 'Copper', 0.40);
INSERT INTO ColumnsDataWF (IDInArticles, ColumnName, Amount) VALUES (1, 'Plumber', 0.30);
INSERT INTO TreeTable (NodePath, Caption) VALUES ('Pipes', 'Pipes');"
catalogue Kitchen.setdb Sets "$common
INSERT INTO Groups (Reference, Description, Manufacturer, TreePath, ArticleDate, KeepDepths) VALUES
 ('K-1', 'Kitchen socket circuit', 'Voltix', 'Kitchen', '2024-03-05 08:00:00', 1),
 ('K-2', 'Sink connection', 'AquaFlow', 'Kitchen', '2024-03-05 08:00:00', 0);
INSERT INTO xTendedFieldData (IDInGroups, FieldName, FieldValue) VALUES (1, 'Room', 'kitchen'), (2, 'Room', 'kitchen');
INSERT INTO TreeTable (NodePath, Caption) VALUES ('Kitchen', 'Kitchen');
INSERT INTO GlobalVars (VarName, VarValue) VALUES ('VAT', '20'), ('Margin', '15');"
catalogue Bathroom.setdb Sets "$common
INSERT INTO Groups (Reference, Description, Manufacturer, TreePath, ArticleDate, KeepDepths) VALUES
 ('B-1', 'Shower connection', 'AquaFlow', 'Bathroom', '2024-03-06 08:00:00', 0);
INSERT INTO TreeTable (NodePath, Caption) VALUES ('Bathroom', 'Bathroom');
INSERT INTO GlobalVars (VarName, VarValue) VALUES ('VAT', '20'), ('Labour', '45');"
echo "Targets: mariadb://qdv005:qdv005@127.0.0.1:3306/qdv005_articles and .../qdv005_sets; samples: $samples"
