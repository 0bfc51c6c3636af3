#!/usr/bin/env bash
# Starts what the library needs on this machine: PostgreSQL in a scratch folder (as the postgres user),
# with the stand-in's compatibility functions and db/schema.sql loaded, and the SQL Server stand-in
# (stubs/SqlServer) on 127.0.0.1. "./start.sh site" also serves the example page (example/) through
# fastcgi-mono-server4 behind nginx. ./stop.sh stops all of it.
# Settings: RUN_DIR, PG_PORT, SQLSERVER_PORT (must match the connection strings), SITE_PORT.
set -euo pipefail
cd "$(dirname "$0")"
RUN_DIR=${RUN_DIR:-/tmp/utility-run}
PG_PORT=${PG_PORT:-55432}
SQLSERVER_PORT=${SQLSERVER_PORT:-14330}
SITE_PORT=${SITE_PORT:-8080}
PG_BIN=/usr/lib/postgresql/15/bin
mkdir -p "$RUN_DIR"
chmod 755 "$RUN_DIR"

wait_port() {
    for _ in $(seq 1 120); do
        (echo >"/dev/tcp/127.0.0.1/$1") 2>/dev/null && return 0
        sleep 0.5
    done
    echo "nothing listens on port $1" >&2
    return 1
}

# PostgreSQL, a new cluster each start, so no rows are kept
rm -rf "$RUN_DIR/pg"
mkdir -p "$RUN_DIR/pg"
chown postgres "$RUN_DIR/pg"
runuser -u postgres -- "$PG_BIN/initdb" -D "$RUN_DIR/pg/data" -A trust -U postgres >"$RUN_DIR/initdb.log"
runuser -u postgres -- "$PG_BIN/pg_ctl" -D "$RUN_DIR/pg/data" -l "$RUN_DIR/pg/server.log" -w \
    -o "-p $PG_PORT -k $RUN_DIR/pg -c listen_addresses=127.0.0.1" start >/dev/null
psql="psql -q -v ON_ERROR_STOP=1 -h 127.0.0.1 -p $PG_PORT -U postgres"
$psql -c "CREATE DATABASE utility"
$psql -d utility -f stubs/SqlServer/compat.sql -f db/schema.sql

# The SQL Server stand-in
dotnet build stubs/SqlServer -c Release -o "$RUN_DIR/sqlserver" >"$RUN_DIR/build.log" || { cat "$RUN_DIR/build.log"; exit 1; }
SQLSERVER_PORT=$SQLSERVER_PORT PG_CONNECTION="Host=127.0.0.1;Port=$PG_PORT;Username=postgres;Database=utility" \
    nohup dotnet "$RUN_DIR/sqlserver/SqlServer.dll" >"$RUN_DIR/sqlserver.log" 2>&1 &
echo $! >"$RUN_DIR/sqlserver.pid"
wait_port "$SQLSERVER_PORT"
echo "SQL Server stand-in on 127.0.0.1:$SQLSERVER_PORT"

[ "${1:-}" = site ] || exit 0

# The example site: built into example/bin, served by fastcgi-mono-server4 behind nginx
dotnet build example >"$RUN_DIR/build-site.log" || { cat "$RUN_DIR/build-site.log"; exit 1; }
mkdir -p example/Images/logo
FASTCGI_PORT=$((SITE_PORT + 1))
MONO_IOMAP=all nohup fastcgi-mono-server4 /applications=/:"$PWD/example" /socket=tcp:127.0.0.1:$FASTCGI_PORT \
    >"$RUN_DIR/fastcgi.log" 2>&1 &
echo $! >"$RUN_DIR/fastcgi.pid"
wait_port "$FASTCGI_PORT"
mkdir -p "$RUN_DIR/nginx"
cat >"$RUN_DIR/nginx/nginx.conf" <<CONF
pid $RUN_DIR/nginx.pid;
error_log $RUN_DIR/nginx/error.log;
events { worker_connections 64; }
http {
    access_log off;
    client_body_temp_path $RUN_DIR/nginx/body;
    fastcgi_temp_path $RUN_DIR/nginx/fastcgi;
    proxy_temp_path $RUN_DIR/nginx/proxy;
    uwsgi_temp_path $RUN_DIR/nginx/uwsgi;
    scgi_temp_path $RUN_DIR/nginx/scgi;
    client_max_body_size 10m;
    server {
        listen 127.0.0.1:$SITE_PORT;
        root $PWD/example;
        location / {
            include /etc/nginx/fastcgi_params;
            fastcgi_param PATH_INFO "";
            fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
            fastcgi_pass 127.0.0.1:$FASTCGI_PORT;
        }
    }
}
CONF
nginx -c "$RUN_DIR/nginx/nginx.conf" -p "$RUN_DIR/nginx"
wait_port "$SITE_PORT"
echo "Example page: http://127.0.0.1:$SITE_PORT/upload.aspx"
