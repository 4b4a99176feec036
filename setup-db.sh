#!/usr/bin/env bash
# Installs MariaDB when missing, starts it when it does not answer, then recreates database pos
# (user pos, password pos) and loads src/schema.sql and example/sample.sql. Safe to run again.
set -euo pipefail
cd "$(dirname "$0")"
sudo=$([ "$(id -u)" = 0 ] || echo sudo)
if ! command -v mariadb >/dev/null; then
  $sudo apt-get update
  $sudo env DEBIAN_FRONTEND=noninteractive apt-get install -y mariadb-server
fi
if ! $sudo mariadb-admin ping >/dev/null 2>&1; then
  $sudo service mariadb start
fi
$sudo mariadb <<SQL
DROP DATABASE IF EXISTS pos;
CREATE DATABASE pos;
CREATE OR REPLACE USER 'pos'@'localhost' IDENTIFIED BY 'pos';
GRANT ALL ON pos.* TO 'pos'@'localhost';
SQL
cat src/schema.sql example/sample.sql | mariadb -upos -ppos pos
