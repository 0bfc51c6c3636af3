#!/usr/bin/env bash
# Stops what ./start.sh started.
cd "$(dirname "$0")"
RUN_DIR=${RUN_DIR:-/tmp/utility-run}
for service in nginx fastcgi sqlserver; do
    [ -f "$RUN_DIR/$service.pid" ] && kill "$(cat "$RUN_DIR/$service.pid")" 2>/dev/null
    rm -f "$RUN_DIR/$service.pid"
done
[ -d "$RUN_DIR/pg/data" ] && runuser -u postgres -- /usr/lib/postgresql/15/bin/pg_ctl -D "$RUN_DIR/pg/data" -m fast stop >/dev/null 2>&1
exit 0
