#!/usr/bin/env bash
# Builds and hosts the PFAjaxRequest page: Mono's ASP.NET (fastcgi-mono-server4) behind nginx on
# 127.0.0.1:8080, with the database stand-in (stubs/db.sh) holding src/App_Data/schema.sql.
#   ./run.sh start   build, start the database and the site; they run until ./run.sh stop
#   ./run.sh stop
#   ./run.sh test    build, start the database with the tests' data and the site, run the tests, stop
set -euo pipefail
root=$(cd "$(dirname "$0")" && pwd)
state=$root/.run
port=${SITE_PORT:-8080}
fcgi=${FCGI_PORT:-9123}
export MONO_IOMAP=all

build() { dotnet build "$root/src/App.vbproj" -nologo -v q -clp:ErrorsOnly; }

start_site() {
    mkdir -p "$state"
    cat > "$state/nginx.conf" <<CONF
worker_processes 1;
pid $state/nginx.pid;
error_log $state/nginx-error.log;
events { worker_connections 64; }
http {
    access_log off;
    client_body_temp_path $state/body;
    fastcgi_temp_path $state/fastcgi;
    proxy_temp_path $state/proxy;
    uwsgi_temp_path $state/uwsgi;
    scgi_temp_path $state/scgi;
    server {
        listen 127.0.0.1:$port;
        root $root/src;
        location / {
            fastcgi_pass 127.0.0.1:$fcgi;
            include /etc/nginx/fastcgi_params;
            fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
            fastcgi_param PATH_INFO "";
        }
    }
}
CONF
    fastcgi-mono-server4 /applications=/:"$root/src" /socket=tcp:127.0.0.1:"$fcgi" > "$state/fastcgi.log" 2>&1 &
    echo $! > "$state/fastcgi.pid"
    nginx -c "$state/nginx.conf"
    for _ in $(seq 120); do
        curl -sf -o /dev/null "http://127.0.0.1:$port/PFAjaxRequest.aspx" && return 0
        sleep 0.5
    done
    echo "the site did not start; see $state/fastcgi.log" >&2
    return 1
}

stop() {
    [ -f "$state/nginx.pid" ] && nginx -c "$state/nginx.conf" -s stop 2>/dev/null || true
    [ -f "$state/fastcgi.pid" ] && kill "$(cat "$state/fastcgi.pid")" 2>/dev/null || true
    rm -f "$state/fastcgi.pid"
    "$root/stubs/db.sh" stop
}

case "${1:-}" in
start)
    build
    "$root/stubs/db.sh" start
    start_site
    echo "site: http://127.0.0.1:$port/PFAjaxRequest.aspx"
    ;;
stop) stop ;;
test)
    build
    trap stop EXIT
    "$root/stubs/db.sh" start "$root"/tests/data/*.sql
    start_site
    SITE_URL="http://127.0.0.1:$port" dotnet test "$root/tests/Tests.vbproj" -nologo
    ;;
*) echo "usage: $0 start | stop | test" >&2; exit 2 ;;
esac
