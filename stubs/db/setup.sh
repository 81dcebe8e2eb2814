#!/usr/bin/env bash
# Stand-in for the retail application's database server: installs MariaDB from Debian's packages
# where missing, starts it on this machine, creates the database shopaid and its user shopaid,
# and loads the schema, the procedures and any data files given as arguments. It can be run again.
set -euo pipefail
here=$(dirname "$0")
command -v mariadbd >/dev/null || { apt-get update -qq && DEBIAN_FRONTEND=noninteractive apt-get install -y -qq mariadb-server; }
mysqladmin ping >/dev/null 2>&1 || service mariadb start
mysql -e "CREATE DATABASE IF NOT EXISTS shopaid; CREATE USER IF NOT EXISTS 'shopaid'@'localhost' IDENTIFIED BY 'shopaid';
  GRANT ALL ON shopaid.* TO 'shopaid'@'localhost';"
cat "$here/schema.sql" "$here/procedures.sql" "$@" | mysql shopaid
