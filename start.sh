#!/usr/bin/env bash
# Starts the site here: builds it, then the SQL Server stand-in (stubs/SqlServer) on the site's database,
# fastcgi-mono-server4 on src/ (stubs/ first on PATH, for vbnc) and nginx in front, and prints the URL.
# `bash start.sh stop` stops them. SITE_DB names the database file (default run/site.db, made from src/App_Data/schema.sql).
set -e
cd "$(dirname "$0")"
top=$(pwd)
run=$top/run
mkdir -p "$run" src/upload
stop() {
  for p in nginx fastcgi sqlserver; do
    [ -f "$run/$p.pid" ] && kill "$(cat "$run/$p.pid")" 2>/dev/null || true
    rm -f "$run/$p.pid"
  done
}
if [ "$1" = stop ]; then stop; exit 0; fi
stop
wait_port() { for _ in $(seq 1 120); do (exec 3<>"/dev/tcp/127.0.0.1/$1") 2>/dev/null && return 0; sleep 0.5; done; echo "port $1 did not open" >&2; exit 1; }
[ -d src/node_modules/jquery ] || npm install --prefix src
dotnet build -v q -nologo src/App.vbproj
dotnet build -v q -nologo stubs/SqlServer -o "$run/sqlserver"
dotnet "$run/sqlserver/SqlServer.dll" 14330 "${SITE_DB:-$run/site.db}" src/App_Data/schema.sql > "$run/sqlserver.log" 2>&1 &
echo $! > "$run/sqlserver.pid"
PATH="$top/stubs:$PATH" fastcgi-mono-server4 /applications=/:"$top/src/" /socket=tcp:127.0.0.1:9000 > "$run/fastcgi.log" 2>&1 &
echo $! > "$run/fastcgi.pid"
nginx -p "$top/" -c conf/nginx.conf
wait_port 14330
wait_port 9000
wait_port 8088
echo "Site: http://127.0.0.1:8088/admin/login.aspx"
