#!/bin/bash
# Installs what is missing, starts MariaDB (schema on a fresh database), builds the page and
# starts the web host (fastcgi-mono-server4 behind nginx) in the background. A second run
# reuses what already runs.
set -e
cd "$(dirname "$0")"
ROOT=$(pwd)
RUN=$ROOT/.run
SOCK=$RUN/mysql.sock
mkdir -p "$RUN"

need=""
for p in mono-complete mono-fastcgi-server4 nginx-light mariadb-server curl; do
    dpkg -s $p >/dev/null 2>&1 || need="$need $p"
done
if [ -n "$need" ]; then
    apt-get update
    DEBIAN_FRONTEND=noninteractive apt-get install -y $need
fi

if ! mariadb-admin --socket="$SOCK" ping >/dev/null 2>&1; then
    if [ ! -d "$RUN/data" ]; then
        mariadb-install-db --no-defaults --datadir="$RUN/data" --user=root --auth-root-authentication-method=normal \
            --lower-case-table-names=1 >"$RUN/install-db.log"
    fi
    nohup setsid mariadbd --no-defaults --datadir="$RUN/data" --user=root --lower-case-table-names=1 --bind-address=127.0.0.1 \
        --port=3306 --socket="$SOCK" --pid-file="$RUN/mariadb.pid" >"$RUN/mariadb.log" 2>&1 &
    for i in $(seq 60); do
        mariadb-admin --socket="$SOCK" ping >/dev/null 2>&1 && break
        sleep 1
    done
fi
if ! mariadb --socket="$SOCK" -e "USE pos" 2>/dev/null; then
    mariadb --socket="$SOCK" -e "CREATE DATABASE pos CHARACTER SET utf8mb4; CREATE USER 'pos'@'127.0.0.1' IDENTIFIED BY 'pos'; GRANT ALL ON pos.* TO 'pos'@'127.0.0.1';"
    mariadb --socket="$SOCK" pos <db/schema.sql
fi

dotnet build src -nologo -v quiet

if ! { [ -f "$RUN/fastcgi.pid" ] && kill -0 "$(cat "$RUN/fastcgi.pid")" 2>/dev/null; }; then
    MONO_IOMAP=all nohup setsid fastcgi-mono-server4 /applications=/:"$ROOT/src/" /socket=tcp:127.0.0.1:9000 >"$RUN/fastcgi.log" 2>&1 &
    echo $! >"$RUN/fastcgi.pid"
fi
if ! { [ -f "$RUN/nginx.pid" ] && kill -0 "$(cat "$RUN/nginx.pid")" 2>/dev/null; }; then
    mkdir -p "$RUN/nginx"
    cat >"$RUN/nginx.conf" <<CONF
pid $RUN/nginx.pid;
error_log $RUN/nginx/error.log;
events {}
http {
    access_log $RUN/nginx/access.log;
    client_body_temp_path $RUN/nginx/body;
    fastcgi_temp_path $RUN/nginx/fastcgi;
    proxy_temp_path $RUN/nginx/proxy;
    uwsgi_temp_path $RUN/nginx/uwsgi;
    scgi_temp_path $RUN/nginx/scgi;
    server {
        listen 127.0.0.1:8080;
        root $ROOT/src;
        location / {
            fastcgi_pass 127.0.0.1:9000;
            include /etc/nginx/fastcgi_params;
            fastcgi_param PATH_INFO "";
            fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
        }
    }
}
CONF
    nginx -c "$RUN/nginx.conf"
fi

URL="http://127.0.0.1:8080/Promotion_link.aspx?LinkID=1&PromoType=1&ToLangID=1"
for i in $(seq 120); do
    [ "$(curl -s -o /dev/null -w '%{http_code}' "$URL")" = 200 ] && break
    sleep 1
done
echo "$URL"
