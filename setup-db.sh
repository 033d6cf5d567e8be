#!/usr/bin/env bash
# Readies MariaDB for the add-in: registers MariaDB's ODBC driver under the name the add-in asks
# for, starts the server when it is not running, loads src/CodeLib.sql and makes the codelib user.
set -euo pipefail
cd "$(dirname "$0")"
driver=$(dpkg -L odbc-mariadb | grep -m1 '/libmaodbc\.so$')
printf '[MySQL ODBC 3.51 Driver]\nDescription=MariaDB Connector/ODBC\nDriver=%s\n' "$driver" > /tmp/codelib-odbc.ini
odbcinst -i -d -r -f /tmp/codelib-odbc.ini >/dev/null
if ! mysqladmin ping >/dev/null 2>&1; then
  service mariadb start >/dev/null
fi
mariadb < src/CodeLib.sql
# The profile dialog's Test opens the mysql database, so the user may read one table there.
mariadb -e "CREATE USER IF NOT EXISTS 'codelib'@'localhost' IDENTIFIED BY 'codelib';
  GRANT ALL ON CodeLib.* TO 'codelib'@'localhost';
  GRANT SELECT ON mysql.help_topic TO 'codelib'@'localhost';"
