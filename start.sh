#!/bin/bash
# Starts the site: Debian's mono-fastcgi-server4 behind Debian's nginx on 127.0.0.1:$PORT.
# Settings (environment): PORT (default 8080), WEB_ROOT (default site/ beside this script).
set -e
ROOT=$(cd "$(dirname "$0")" && pwd)
WEB=$(cd "${WEB_ROOT:-$ROOT/site}" && pwd)
PORT=${PORT:-8080}
FCGI=$((PORT + 1))
RUN=/tmp/rennelin-$PORT
[ -f "$WEB/bin/RenneLin.Web.dll" ] || dotnet build "$ROOT/001_RenneLin/src/App.vbproj" >&2
# The seed database of the new-database page and the sample data file (with the seed's report list, as a new data file gets), made from their SQL when absent.
[ -f "$WEB/Admin/Setting/Activity.cdb" ] || sqlite3 "$WEB/Admin/Setting/Activity.cdb" < "$WEB/Admin/Setting/Activity.sql"
[ -f "$WEB/Admin/Setting/Sample_Datafile2010.mdb" ] || (cat "$WEB/Setting/Schema.sql" "$WEB/Admin/Setting/Sample_Datafile2010.sql"; grep "^INSERT INTO ReportList" "$WEB/Admin/Setting/Activity.sql") | sqlite3 "$WEB/Admin/Setting/Sample_Datafile2010.mdb"
mkdir -p "$RUN"
cat > "$RUN/nginx.conf" <<CONF
daemon off;
pid $RUN/nginx.pid;
error_log $RUN/error.log;
events {}
http {
  access_log $RUN/access.log;
  client_body_temp_path $RUN/body; fastcgi_temp_path $RUN/fastcgi; proxy_temp_path $RUN/proxy;
  uwsgi_temp_path $RUN/uwsgi; scgi_temp_path $RUN/scgi;
  include /etc/nginx/mime.types;
  client_max_body_size 20m;
  charset utf-8;
  server {
    listen 127.0.0.1:$PORT;
    root $WEB;
    index Default.aspx;
    location / {
      fastcgi_pass 127.0.0.1:$FCGI;
      include /etc/nginx/fastcgi_params;
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
      fastcgi_param PATH_INFO "";
    }
  }
}
CONF
export MONO_IOMAP=all
fastcgi-mono-server4 /applications=/:"$WEB"/ /socket=tcp:127.0.0.1:$FCGI > "$RUN/mono.log" 2>&1 &
MONO_PID=$!
nginx -c "$RUN/nginx.conf" &
NGINX_PID=$!
trap 'kill $MONO_PID $NGINX_PID 2>/dev/null' EXIT INT TERM
echo "http://127.0.0.1:$PORT/Default.aspx"
wait
