#!/bin/bash
# Starts the program: builds the site, starts the PostgreSQL stand-in (its three databases created
# and loaded when missing, or anew with RESET=1), Mono's fastcgi server and nginx; prints the address.
set -e
top=$(cd "$(dirname "$0")/.." && pwd)
run=$top/run
site=$top/src
pgbin=/usr/lib/postgresql/15/bin
port=55432
psql="psql -h 127.0.0.1 -p $port -U postgres -v ON_ERROR_STOP=1 -q"
bash "$top/scripts/stop.sh" >/dev/null 2>&1 || true
mkdir -p "$run/tmp"
chmod 777 "$run/tmp"
dotnet build "$site/DaltenorCongest.vbproj" -v q -nologo >"$run/build.log" 2>&1 || { cat "$run/build.log"; exit 1; }

[ "${RESET:-0}" = 1 ] && rm -rf "$run/pg"
fresh=0
if [ ! -d "$run/pg/data" ]; then
    mkdir -p "$run/pg"
    chown postgres "$run/pg"
    su postgres -c "$pgbin/initdb -D '$run/pg/data' -A trust -U postgres" >"$run/initdb.log"
    fresh=1
fi
su postgres -c "$pgbin/pg_ctl -D '$run/pg/data' -l '$run/pg/log' -w -o \"-p $port -k '$run/pg' -c listen_addresses=127.0.0.1\" start" >/dev/null
if [ $fresh = 1 ]; then
    for d in llm2 webdb dpdb; do
        $psql -c "CREATE DATABASE $d"
        $psql -d $d -c "CREATE EXTENSION postgis"
    done
    files=(-f "$top/stubs/postgres/oracle_compat.sql" -f "$site/App_Data/db/llm2.sql")
    for f in map_layers equipment; do
        [ -f "$site/App_Data/db/$f.sql" ] && files+=(-f "$site/App_Data/db/$f.sql")
    done
    $psql -d llm2 "${files[@]}" >"$run/load.log"
    for d in webdb dpdb; do
        $psql -d $d -f "$top/stubs/postgres/sqlserver_compat.sql" -f "$site/App_Data/db/display.sql" >>"$run/load.log"
    done
fi

cd "$site"
PATH="$top/stubs:$PATH" MONO_IOMAP=all nohup fastcgi-mono-server4 /applications=/:"$site" \
    /socket=tcp:127.0.0.1:9001 /logfile="$run/fastcgi.log" >"$run/fastcgi.out" 2>&1 &
echo $! >"$run/fastcgi.pid"
sed -e "s#@RUN@#$run#g" -e "s#@SITE@#$site#g" "$top/stubs/host/nginx.conf" >"$run/nginx.conf"
nginx -c "$run/nginx.conf" -p "$run" 2>>"$run/nginx-error.log"
for i in $(seq 1 120); do
    code=$(curl -s -o /dev/null -w '%{http_code}' http://127.0.0.1:8080/configPath.aspx || true)
    [ "$code" = 200 ] && break
    sleep 1
done
echo "Site: http://127.0.0.1:8080/Congestion_Management_List.aspx (status $code)"
