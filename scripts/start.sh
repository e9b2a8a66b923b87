#!/usr/bin/env bash
# Command (b): starts the program (under Xvfb when there is no display), with the PostgreSQL
# database holding the example and the PDF printer it uses; stops them when the program closes.
set -u
cd "$(dirname "$0")/.."
source scripts/services.sh
trap stop_services EXIT
# the example database (example/sales_data.sql); example/sales_report.xml connects to port 5432
psql -q -h "$TRPT_PG_SOCKET" -p "$TRPT_PG_PORT" -U rpt -d rptdb -f example/sales_data.sql >/dev/null
[ "$TRPT_PG_PORT" = 5432 ] || echo "PostgreSQL is on port $TRPT_PG_PORT, not 5432: change Port= in example/sales_report.xml" >&2
dotnet build TranscendSQLReport.sln -nologo -v q || exit 1
cd TranscendSQLReport/bin/Debug/net48
if [ -n "${DISPLAY:-}" ]; then mono TranscendSQLReport.exe; else xvfb-run -a -s "-screen 0 1280x1024x24" mono TranscendSQLReport.exe; fi
