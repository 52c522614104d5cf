#!/usr/bin/env bash
# Starts the database side: PostgreSQL, the database trlmixpay with db/schema.sql when it is missing,
# and the SQL Server stand-in (stubs/SqlServer) on 127.0.0.1:$TDS_PORT. Pids and logs go to .run/.
set -euo pipefail
cd "$(dirname "$0")/.."
export TDS_PORT=${TDS_PORT:-14330}
mkdir -p .run
if ! pg_lsclusters -h | grep -q online; then
  pg_ctlcluster "$(ls /etc/postgresql | head -n 1)" main start
  touch .run/postgresql.started
fi
su postgres -c "psql -tAc \"select 1 from pg_roles where rolname='root'\"" | grep -q 1 || su postgres -c "createuser -s root"
if ! psql -d postgres -tAc "select 1 from pg_database where datname='trlmixpay'" | grep -q 1; then
  createdb trlmixpay
  psql -q -v ON_ERROR_STOP=1 -d trlmixpay -f db/schema.sql
fi
if ! { [[ -f .run/sqlserver.pid ]] && kill -0 "$(cat .run/sqlserver.pid)" 2>/dev/null; }; then
  dotnet build -nologo -v q -clp:ErrorsOnly stubs/SqlServer
  nohup dotnet stubs/SqlServer/bin/Debug/net10.0/SqlServer.dll > .run/sqlserver.log 2>&1 &
  echo $! > .run/sqlserver.pid
fi
for _ in $(seq 100); do
  (exec 3<>"/dev/tcp/127.0.0.1/$TDS_PORT") 2>/dev/null && exit 0
  sleep 0.2
done
echo "the SQL Server stand-in did not start: see .run/sqlserver.log" >&2
exit 1
