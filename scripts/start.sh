#!/usr/bin/env bash
# Command (b): starts the program (under Xvfb when there is no display), with the PostgreSQL
# database and the PDF printer it uses; stops them when the program closes.
set -u
cd "$(dirname "$0")/.."
source scripts/services.sh
trap stop_services EXIT
dotnet build TranscendSQLReport.sln -nologo -v q || exit 1
cd 004_TranscendSQLReport/src/bin/Debug/net48
if [ -n "${DISPLAY:-}" ]; then mono TranscendSQLReport.exe; else xvfb-run -a -s "-screen 0 1280x1024x24" mono TranscendSQLReport.exe; fi
