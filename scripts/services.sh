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
  # The Slovene locale in code page 1250, which the program's Encoding.Default stands for (the RTF
  # exports declare \ansicpg1250). Mono takes Encoding.Default from the locale's code set name, so
  # glibc's CP1250 charmap is used under the name .NET knows, WINDOWS-1250.
  if ! LANG=sl_SI.WINDOWS-1250 locale charmap 2>/dev/null | grep -qx WINDOWS-1250; then
    zcat /usr/share/i18n/charmaps/CP1250.gz | sed 's/^<code_set_name>.*/<code_set_name> WINDOWS-1250/' >/tmp/CynoTia/WINDOWS-1250
    localedef -i sl_SI -f /tmp/CynoTia/WINDOWS-1250 sl_SI.WINDOWS-1250
  fi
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
