#!/usr/bin/env bash
# Stand-in for the vendor's server: installs MariaDB from Debian's packages, starts it on
# 127.0.0.1 and loads stubs/server.sql.
set -e
if ! command -v mariadbd >/dev/null; then
  apt-get update -qq
  DEBIAN_FRONTEND=noninteractive apt-get install -y -qq mariadb-server >/dev/null
fi
service mariadb start >/dev/null
mariadb < "$(dirname "$0")/server.sql"
