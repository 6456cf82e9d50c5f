#!/usr/bin/env bash
# Builds and hosts the site: the shopping and reviews service stand-in on 127.0.0.1:8081,
# fastcgi-mono-server4 on 127.0.0.1:9000 and nginx at http://127.0.0.1:8080/.
# Usage: bash site.sh start | stop | test
set -e
cd "$(dirname "$0")"
top=$PWD
run=$top/.run

build() {
    dotnet build src/OblaRex.vbproj -nologo -v q
    dotnet build stubs/ShoppingService/ShoppingService.vbproj -nologo -v q
}

stop() {
    [ -f "$run/nginx.pid" ] && nginx -c "$run/nginx.conf" -p "$run" -s stop 2>/dev/null || true
    for f in "$run"/stub.pid "$run"/fastcgi.pid; do
        [ -f "$f" ] || continue
        kill "$(cat "$f")" 2>/dev/null || true
        # The next start needs the port: wait until the process has gone.
        for i in $(seq 1 50); do kill -0 "$(cat "$f")" 2>/dev/null || break; sleep 0.2; done
        rm -f "$f"
    done
}

start() {
    build
    stop
    mkdir -p "$run"
    nohup mono stubs/ShoppingService/bin/Debug/net48/ShoppingService.exe 8081 >"$run/stub.log" 2>&1 &
    echo $! >"$run/stub.pid"
    PATH="$top/stubs:$PATH" nohup fastcgi-mono-server4 /applications=/:"$top/src" /socket=tcp:127.0.0.1:9000 >"$run/fastcgi.log" 2>&1 &
    echo $! >"$run/fastcgi.pid"
    cat >"$run/nginx.conf" <<EOF
pid $run/nginx.pid;
error_log $run/nginx-error.log;
events {}
http {
    access_log off;
    server {
        listen 127.0.0.1:8080;
        root $top/src;
        location = / { return 302 /default.aspx; }
        location / {
            fastcgi_pass 127.0.0.1:9000;
            include /etc/nginx/fastcgi_params;
            fastcgi_param PATH_INFO "";
            fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
        }
    }
}
EOF
    nginx -c "$run/nginx.conf" -p "$run"
    # The first request compiles the skin's markup; the site is up once the home page answers.
    for i in $(seq 1 90); do
        curl -sf -o /dev/null --max-time 60 http://127.0.0.1:8080/default.aspx && { echo "site at http://127.0.0.1:8080/default.aspx"; return 0; }
        sleep 2
    done
    echo "the site did not start: see $run/*.log" >&2
    return 1
}

case "$1" in
    start) start ;;
    stop) stop ;;
    test) trap stop EXIT; start; dotnet test tests/OblaRex.Tests.vbproj -nologo ;;
    *) echo "usage: bash site.sh start | stop | test" >&2; exit 2 ;;
esac
