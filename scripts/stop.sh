#!/bin/bash
# Stops nginx, Mono's fastcgi server and the PostgreSQL stand-in started by scripts/start.sh.
top=$(cd "$(dirname "$0")/.." && pwd)
run=$top/run
[ -f "$run/nginx.pid" ] && kill "$(cat "$run/nginx.pid")" 2>/dev/null
[ -f "$run/fastcgi.pid" ] && kill "$(cat "$run/fastcgi.pid")" 2>/dev/null
rm -f "$run/nginx.pid" "$run/fastcgi.pid"
[ -d "$run/pg/data" ] && su postgres -c "/usr/lib/postgresql/15/bin/pg_ctl -D '$run/pg/data' -m fast -w stop" >/dev/null 2>&1
exit 0
