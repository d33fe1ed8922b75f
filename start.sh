#!/bin/bash
# Starts the page: fastcgi-mono-server4 serves the web root (src/, or the folder given as the
# first argument) behind nginx on 127.0.0.1:$PORT (8080 when unset). The database is made from
# the schema when it is missing. Ctrl+C (or ending this script) stops both servers.
set -e
root=$(cd "${1:-$(dirname "$0")/src}" && pwd)
port=${PORT:-8080}
fastcgi_port=${FASTCGI_PORT:-$((port + 1))}
database="$root/App_Data/database.sqlite"
[ -f "$database" ] || sqlite3 "$database" < "$root/App_Data/schema.sql"

run=$(mktemp -d)
chmod 755 "$run"
cat > "$run/nginx.conf" <<CONF
daemon off;
worker_processes 1;
pid $run/nginx.pid;
error_log stderr;
events { }
http {
    access_log off;
    client_body_temp_path $run;
    client_body_buffer_size 1m;
    server {
        listen 127.0.0.1:$port;
        location / {
            include /etc/nginx/fastcgi_params;
            fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
            fastcgi_param PATH_INFO "";
            fastcgi_pass 127.0.0.1:$fastcgi_port;
        }
        root "$root";
    }
}
CONF

fastcgi-mono-server4 /applications=/:"$root" /socket=tcp:127.0.0.1:$fastcgi_port &
fastcgi=$!
nginx -c "$run/nginx.conf" -p "$run" &
web=$!
trap 'kill $fastcgi $web 2>/dev/null; rm -rf "$run"' EXIT
trap 'exit 0' INT TERM
echo "Serving $root at http://127.0.0.1:$port/"
echo "Sign in and open the page: http://127.0.0.1:$port/login.aspx?UserID=admin&PasswordListTemplateID=1&PasswordList=Servers&ScreenResolution=1920x1080&ReturnUrl=/admin/templates/viewpermissions.aspx"
wait
