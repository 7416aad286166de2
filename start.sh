#!/bin/sh
# Serves the site at http://127.0.0.1:PORT/loggedout.aspx (PORT is 8080 unless given) with
# fastcgi-mono-server4 on PORT+1 behind nginx, until it is stopped. It builds src/ and serves it;
# with SITE_DIR set, it serves that built copy instead. Database files missing from the site's
# App_Data are made from App_Data/Schema.sql.
set -e
port=${1:-8080}
here=$(cd "$(dirname "$0")" && pwd)
if [ -z "$SITE_DIR" ]; then
    dotnet build "$here/src/App.vbproj"
    SITE_DIR=$here/src
fi
for db in Database.db HighAvailability.db; do
    [ -f "$SITE_DIR/App_Data/$db" ] || sqlite3 "$SITE_DIR/App_Data/$db" < "$SITE_DIR/App_Data/Schema.sql"
done
run=$(mktemp -d)
cat > "$run/nginx.conf" <<EOF
daemon off;
pid $run/nginx.pid;
error_log $run/error.log;
events {}
http {
    access_log off;
    client_body_temp_path $run/body;
    fastcgi_temp_path $run/fastcgi;
    server {
        listen 127.0.0.1:$port;
        root $SITE_DIR;
        # Hidden from the web, as ASP.NET's own host hides them.
        location ~ ^/(App_Data|bin)/ { return 404; }
        location / {
            include /etc/nginx/fastcgi_params;
            fastcgi_param PATH_INFO "";
            fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
            fastcgi_pass 127.0.0.1:$((port + 1));
        }
    }
}
EOF
fastcgi-mono-server4 /applications=/:"$SITE_DIR" /socket=tcp:127.0.0.1:$((port + 1)) &
mono_pid=$!
nginx -e "$run/error.log" -p "$run" -c "$run/nginx.conf" &
nginx_pid=$!
trap 'kill $mono_pid $nginx_pid; rm -rf "$run"' EXIT
trap 'exit 0' INT TERM
wait
