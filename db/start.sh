#!/usr/bin/env bash
# Starts the MariaDB server of this machine if it is not running, then loads the schema
# (db/schema.sql is idempotent) and, when asked with --sample, the sample data.
set -euo pipefail
cd "$(dirname "$0")"
if ! mysqladmin ping >/dev/null 2>&1; then
  service mariadb start >/dev/null 2>&1 || (mysqld_safe --user=mysql >/dev/null 2>&1 &)
  for _ in $(seq 60); do mysqladmin ping >/dev/null 2>&1 && break; sleep 1; done
fi
mysql < schema.sql
if [ "${1:-}" = "--sample" ]; then mysql < sample.sql; fi
