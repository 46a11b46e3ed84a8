#!/usr/bin/env bash
# Starts (or stops) what the program needs on this machine: MariaDB with the SQL Server stand-in,
# the schema and seed data of 002_CynoTia/sql, and CUPS with the cups-pdf printer "PDF".
set -euo pipefail
cd "$(dirname "$0")/.."
sql=002_CynoTia/sql
case "${1:-start}" in
start)
  bash stubs/SqlServer/sqlserver.sh start
  # Each script names its database before ".sql": NN_name.DATABASE.sql, loaded in name order.
  for f in $sql/*.sql; do
    db=${f%.sql}; db=${db##*.}
    bash stubs/SqlServer/sqlserver.sh load "$f" "$db"
  done
  mkdir -p /tmp/CynoTia && cp $sql/dtecbs-l.xml /tmp/CynoTia/
  # lpstat -r exits 0 whether or not the scheduler runs: its words tell.
  running() { LC_ALL=C lpstat -r 2>/dev/null | grep -q "is running"; }
  if ! running; then
    mkdir -p /run/cups && cupsd
    for i in $(seq 1 20); do running && break; sleep 0.5; done
  fi
  lpstat -p PDF >/dev/null 2>&1 ||
    lpadmin -p PDF -E -v cups-pdf:/ -P /usr/share/ppd/cups-pdf/CUPS-PDF_opt.ppd
  lpadmin -d PDF
  ;;
stop)
  bash stubs/SqlServer/sqlserver.sh stop || true
  ;;
esac
