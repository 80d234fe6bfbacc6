#!/bin/bash
# Starts the SQL Server stand-in: PostgreSQL (installed where missing) with database elrivo
# (prelude, schema, start data loaded when it is made), then stubs/SqlServer on 127.0.0.1:${SQLSERVER_PORT:-1433}.
set -e
cd "$(dirname "$0")/.."
if ! ls /usr/lib/postgresql/*/bin/pg_ctl >/dev/null 2>&1; then
  apt-get update -qq && DEBIAN_FRONTEND=noninteractive apt-get install -y -qq postgresql
fi
version=$(ls /usr/lib/postgresql | sort -n | tail -1)
pg_lsclusters -h | grep -q "^$version main" || pg_createcluster "$version" main
pg_ctlcluster "$version" main start 2>/dev/null || true
until su postgres -c "psql -qtAc 'SELECT 1'" >/dev/null 2>&1; do sleep 1; done
su postgres -c "psql -qtAc \"SELECT 1 FROM pg_roles WHERE rolname = 'root'\"" | grep -q 1 || su postgres -c "createuser -s root"
if ! psql -d postgres -qtAc "SELECT 1 FROM pg_database WHERE datname = 'elrivo'" | grep -q 1; then
  createdb elrivo
  cat stubs/SqlServer/prelude.sql database/schema.sql database/datos.sql | psql -q -v ON_ERROR_STOP=1 -d elrivo
fi
port=${SQLSERVER_PORT:-1433}
if ! (exec 3<>/dev/tcp/127.0.0.1/$port) 2>/dev/null; then
  dotnet build stubs/SqlServer -o stubs/SqlServer/bin/out -v q -nologo >/dev/null
  nohup dotnet stubs/SqlServer/bin/out/SqlServer.dll > /tmp/sqlserver-stand-in.log 2>&1 &
  for i in $(seq 60); do (exec 3<>/dev/tcp/127.0.0.1/$port) 2>/dev/null && break; sleep 0.5; done
fi
(exec 3<>/dev/tcp/127.0.0.1/$port) 2>/dev/null && echo "SQL Server stand-in listening on 127.0.0.1:$port"
