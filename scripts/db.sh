#!/bin/bash
# Sets up the MariaDB database that stands in for SQL Server: installs and starts mariadb-server,
# creates the database and user "alravia" (password "alravia") and loads every
# 002_AlraviaCore/sql/*.sql in name order into a freshly created database. Run as root.
# The app and tests connect with:
#   Server=127.0.0.1;Port=3306;Database=alravia;User ID=alravia;Password=alravia;
# (no further options: MySqlConnector reads CHAR(36) as Guid and counts found rows by default)
set -e
cd "$(dirname "$0")/.."

if ! command -v mariadb >/dev/null 2>&1 || [ ! -x /usr/sbin/mariadbd ]; then
    apt-get install -y mariadb-server || { apt-get update && apt-get install -y mariadb-server; }
fi

service mariadb status >/dev/null 2>&1 || service mariadb start
for i in $(seq 1 30); do mariadb -e "SELECT 1" >/dev/null 2>&1 && break; sleep 1; done

mariadb <<'SQL'
DROP DATABASE IF EXISTS alravia;
CREATE DATABASE alravia CHARACTER SET utf8mb4 COLLATE utf8mb4_general_ci;
CREATE USER IF NOT EXISTS 'alravia'@'localhost' IDENTIFIED BY 'alravia';
CREATE USER IF NOT EXISTS 'alravia'@'127.0.0.1' IDENTIFIED BY 'alravia';
GRANT ALL PRIVILEGES ON alravia.* TO 'alravia'@'localhost';
GRANT ALL PRIVILEGES ON alravia.* TO 'alravia'@'127.0.0.1';
FLUSH PRIVILEGES;
SQL

for f in $(ls 002_AlraviaCore/sql/*.sql 2>/dev/null | sort); do
    echo "loading $f"
    mariadb alravia < "$f"
done
