#!/usr/bin/env bash
# Host setup for the tests and the example, run as root; safe to run again.
# Debian's MariaDB stands in for the MySQL and SQL Server hosts that the library's classes reach;
# unixODBC with the MariaDB ODBC driver serves CDBMyODBC.
set -e
here=$(cd "$(dirname "$0")" && pwd)
if ! dpkg -s mariadb-server unixodbc odbc-mariadb >/dev/null 2>&1; then
  apt-get update
  DEBIAN_FRONTEND=noninteractive apt-get install -y mariadb-server unixodbc odbc-mariadb
fi
mariadb-admin ping >/dev/null 2>&1 || service mariadb start
# The database and the account that the connection strings name, and a second account for the
# calls that take a user name and password.
mariadb <<'SQL'
CREATE DATABASE IF NOT EXISTS POS;
CREATE USER IF NOT EXISTS 'POSAdmin'@'localhost' IDENTIFIED BY '<password>';
GRANT ALL PRIVILEGES ON *.* TO 'POSAdmin'@'localhost';
CREATE USER IF NOT EXISTS 'POSClerk'@'localhost' IDENTIFIED BY 'clerk';
GRANT ALL PRIVILEGES ON POS.* TO 'POSClerk'@'localhost';
SQL
# Windows' Default data source, which CDBMyODBC's strings reach through stubs/odbc/libodbc.so.2.
printf '[Default]\nDriver = MariaDB Unicode\n' > /etc/odbc.ini
real=/usr/lib/$(gcc -print-multiarch)/libodbc.so.2
tmp=$(mktemp -d)
gcc -shared -o "$tmp/libreal.so" -Wl,-soname,"$real" -x c /dev/null
gcc -shared -fPIC -O2 -o "$here/odbc/libodbc.so.2" -Wl,-soname,libodbc.so.2 "$here/odbc/odbc.c" \
  -Wl,--no-as-needed "$tmp/libreal.so"
rm -r "$tmp"
