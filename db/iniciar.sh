#!/usr/bin/env bash
# Starts MariaDB on this machine with sql_mode='' when it is not running, creates the database and
# the user that DAL.AcessoDados names by default (loja / loja), and loads schema.sql. Can be run
# again: it keeps what the tables hold.
set -euo pipefail
cd "$(dirname "$0")"
if ! mysqladmin ping >/dev/null 2>&1; then
    mkdir -p /run/mysqld
    chown mysql:mysql /run/mysqld
    mysqld_safe --sql-mode='' >/dev/null 2>&1 &
    for i in $(seq 60); do
        mysqladmin ping >/dev/null 2>&1 && break
        sleep 1
    done
fi
mysql -u root <<'SQL'
SET GLOBAL sql_mode = '';
CREATE DATABASE IF NOT EXISTS loja;
CREATE USER IF NOT EXISTS 'loja'@'localhost' IDENTIFIED BY 'loja';
GRANT ALL ON loja.* TO 'loja'@'localhost';
SQL
mysql -u root loja < schema.sql
echo "MariaDB: database loja ready"
