#!/bin/bash
# Starts the site with its stand-ins on 127.0.0.1 and stops them all when it ends (Ctrl+C):
#   ./run.sh [port, 8080 if none] [data folder, ./data if none]
# The site is on the port; the SQL Server stand-in, the mail server and fastcgi-mono-server4 on the next three.
set -e
cd "$(dirname "$0")"
PORT=${1:-8080}
DATA=$(realpath -m "${2:-data}")
mkdir -p "$DATA"
dotnet build src/App.vbproj -nologo -v q
dotnet build stubs/TdsServer/TdsServer.vbproj -nologo -v q
[ -f "$DATA/portal.db" ] || sqlite3 "$DATA/portal.db" < src/schema.sql

# The site runs from a copy in the data folder, its web.config pointed at this copy's ports.
SITE=$DATA/site
rm -rf "$SITE" && mkdir -p "$SITE"
cp -r src/web.config src/bin src/App_JScript src/images "$SITE"
sed -i "s/127.0.0.1,8081;/127.0.0.1,$((PORT + 1));/; s/port=\"8082\"/port=\"$((PORT + 2))\"/" "$SITE/web.config"
cat > "$DATA/nginx.conf" <<NGINX
daemon off;
pid $DATA/nginx.pid;
error_log $DATA/nginx-error.log;
events {}
http {
    access_log off;
    client_body_temp_path $DATA/nginx-body;
    fastcgi_temp_path $DATA/nginx-fastcgi;
    proxy_temp_path $DATA/nginx-proxy;
    uwsgi_temp_path $DATA/nginx-uwsgi;
    scgi_temp_path $DATA/nginx-scgi;
    include /etc/nginx/mime.types;
    server {
        listen 127.0.0.1:$PORT;
        root $SITE;
        location / {
            fastcgi_pass 127.0.0.1:$((PORT + 3));
            include /etc/nginx/fastcgi_params;
            fastcgi_param PATH_INFO "";
            fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
        }
    }
}
NGINX

trap 'kill $(jobs -p) 2>/dev/null' EXIT
dotnet stubs/TdsServer/bin/TdsServer.dll $((PORT + 1)) "$DATA/portal.db" &
/usr/bin/python3 -m aiosmtpd -n -l 127.0.0.1:$((PORT + 2)) -c aiosmtpd.handlers.Mailbox "$DATA/mail" &
fastcgi-mono-server4 /applications=/:"$SITE" /socket=tcp:127.0.0.1:$((PORT + 3)) > "$DATA/fastcgi.log" 2>&1 &
/usr/sbin/nginx -c "$DATA/nginx.conf" &
echo "Mail lands in $DATA/mail/new"
echo "http://127.0.0.1:$PORT/admin/passwordresetportal/verificationpolicies/default.aspx"
wait
