#!/usr/bin/env bash
# Sourced by check.sh and start.sh: installs what the program needs on this machine (Debian, as root),
# starts PostgreSQL on 127.0.0.1 and CUPS with the cups-pdf virtual printer (named PDF, the default),
# and defines stop_services to stop what was started here.
PKGS="mono-complete xvfb xauth xdotool cups printer-driver-cups-pdf poppler-utils postgresql odbc-postgresql unixodbc fonts-wqy-microhei"
missing=""
for p in $PKGS; do dpkg -s "$p" >/dev/null 2>&1 || missing="$missing $p"; done
if [ -n "$missing" ]; then
  apt-get update -qq && DEBIAN_FRONTEND=noninteractive apt-get install -y -qq --no-install-recommends $missing >/dev/null
fi
command -v dotnet >/dev/null || { echo "dotnet SDK is required" >&2; exit 1; }

export MONO_IOMAP=all LANG=C.UTF-8

# PostgreSQL on loopback, in a folder of its own
PGBIN=$(ls -d /usr/lib/postgresql/*/bin | sort -V | tail -n 1)
export TRPT_PG_PORT=${TRPT_PG_PORT:-5432}
while (echo > /dev/tcp/127.0.0.1/$TRPT_PG_PORT) 2>/dev/null; do TRPT_PG_PORT=$((TRPT_PG_PORT + 1)); done
PGDIR=$(mktemp -d); chown postgres:postgres "$PGDIR"
runuser -u postgres -- "$PGBIN/initdb" -D "$PGDIR/data" --auth-local=trust --auth-host=scram-sha-256 -U postgres >/dev/null
runuser -u postgres -- "$PGBIN/pg_ctl" -D "$PGDIR/data" -l "$PGDIR/log" -w \
  -o "-k $PGDIR -p $TRPT_PG_PORT -c listen_addresses=127.0.0.1" start >/dev/null
psql -q -h "$PGDIR" -p "$TRPT_PG_PORT" -U postgres -c "CREATE ROLE rpt LOGIN PASSWORD 'rptpw'" -c "CREATE DATABASE rptdb OWNER rpt"
export TRPT_PG_SOCKET=$PGDIR
export TRPT_ODBC="Driver={PostgreSQL Unicode};Server=127.0.0.1;Port=$TRPT_PG_PORT;Database=rptdb;Uid=rpt;Pwd=rptpw"

# CUPS and the PDF printer
CUPS_STARTED=""
if ! pgrep -x cupsd >/dev/null; then /usr/sbin/cupsd; CUPS_STARTED=1; fi
for i in $(seq 50); do lpstat -r >/dev/null 2>&1 && break; sleep 0.2; done
lpstat -p PDF >/dev/null 2>&1 || lpadmin -p PDF -v cups-pdf:/ -m lsb/usr/cups-pdf/CUPS-PDF_opt.ppd -E
lpadmin -d PDF
export TRPT_PDF_DIR=$HOME/PDF

stop_services() {
  runuser -u postgres -- "$PGBIN/pg_ctl" -D "$PGDIR/data" -m fast stop >/dev/null 2>&1
  rm -rf "$PGDIR"
  [ -n "$CUPS_STARTED" ] && pkill -x cupsd
  return 0
}
