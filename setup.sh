#!/usr/bin/env bash
# Installs what is missing (Mono, MariaDB), starts MariaDB on 127.0.0.1, creates the database and
# its user, and loads src/Schema.sql, then any SQL files given as arguments.
set -euo pipefail
cd "$(dirname "$0")"
if ! command -v mono >/dev/null || ! command -v mysqld_safe >/dev/null; then
  apt-get update
  DEBIAN_FRONTEND=noninteractive apt-get install -y mono-devel mariadb-server
fi
if ! mysqladmin ping >/dev/null 2>&1; then
  mkdir -p /run/mysqld && chown mysql:mysql /run/mysqld
  (mysqld_safe --bind-address=127.0.0.1 --port=3306 >/dev/null 2>&1 &)
  for i in $(seq 60); do mysqladmin ping >/dev/null 2>&1 && break; sleep 1; done
fi
mysql -e "CREATE DATABASE IF NOT EXISTS pospayment CHARACTER SET utf8mb4;
  CREATE USER IF NOT EXISTS 'pos'@'localhost' IDENTIFIED BY 'pospass';
  CREATE USER IF NOT EXISTS 'pos'@'127.0.0.1' IDENTIFIED BY 'pospass';
  GRANT ALL ON pospayment.* TO 'pos'@'localhost';
  GRANT ALL ON pospayment.* TO 'pos'@'127.0.0.1';"
for f in src/Schema.sql "$@"; do mysql --default-character-set=utf8mb4 pospayment < "$f"; done
