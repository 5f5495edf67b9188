#!/bin/bash
# bash build.sh        builds every project
# bash build.sh db     creates the databases samm (samm/samm.sql) and erp (stubs/erp.sql)
# bash build.sh test   creates the databases, builds and starts the site, runs every test and stops the site
set -e
cd "$(dirname "$0")"
export MONO_IOMAP=all PGOPTIONS="-c client_min_messages=warning"
PG="host=127.0.0.1 user=samm password=samm"
case "$1" in
db)
  psql "$PG dbname=postgres" -q -c "drop database if exists samm" -c "drop database if exists erp" -c "create database samm" -c "create database erp"
  psql "$PG dbname=samm" -q -v ON_ERROR_STOP=1 -f samm/samm.sql > /dev/null
  if [ -f stubs/erp.sql ]; then psql "$PG dbname=erp" -q -v ON_ERROR_STOP=1 -f stubs/erp.sql > /dev/null; fi ;;
test)
  bash build.sh db
  bash site.sh start
  trap 'bash site.sh stop' EXIT
  mono "$(dotnet nuget locals global-packages -l | sed 's/^[^:]*: *//')/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" tests/*/bin/Debug/net48/*.Tests.dll ;;
*)
  dotnet build build.proj -nologo -v q ;;
esac
