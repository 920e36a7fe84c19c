#!/usr/bin/env bash
# Starts the site: the SQL Server stand-in, fastcgi-mono-server4 and nginx, all on 127.0.0.1.
#   ./run.sh          build, start, print the URL      ./run.sh stop    end them by their saved PIDs
# WEB_PORT (8080), DB_PORT (14330) and DATA_DIR (.data) may be set from outside.
set -u
root=$(cd "$(dirname "$0")" && pwd)
run="$root/.data/run"
WEB_PORT=${WEB_PORT:-8080}; DB_PORT=${DB_PORT:-14330}; FCGI_PORT=${FCGI_PORT:-9000}
DATA_DIR=${DATA_DIR:-$root/.data/db}
stop() {
  for p in nginx fastcgi sqlserver; do
    [ -f "$run/$p.pid" ] && kill "$(cat "$run/$p.pid")" 2>/dev/null; rm -f "$run/$p.pid"
  done
}
if [ "${1:-}" = stop ]; then stop; echo "stopped"; exit 0; fi
stop
mkdir -p "$run" "$DATA_DIR" "$root/Web/App_Data" "$root/Web/Filemine" "$root/Web/layouts" "$root/Web/accactive"
dotnet build "$root/Automation.sln" -nologo -v q 2>&1 | grep -E " error |rror\(s\)" | sort -u
[ "${PIPESTATUS[0]}" -eq 0 ] || { echo "build failed"; exit 1; }
cat > "$root/Web/App_Data/local.config" <<CFG
<appSettings>
  <add key="DatabaseServerAdd" value="127.0.0.1,$DB_PORT" />
  <add key="WebServerAdd" value="127.0.0.1:$WEB_PORT" />
  <add key="ServerPath" value="$root/Web/" />
  <add key="ServerTmpPath" value="$root/Web/Filemine/" />
</appSettings>
CFG
export MONO_IOMAP=all
dotnet "$root/stubs/SqlServer/bin/Debug/net10.0/SqlServer.dll" "$DB_PORT" "$DATA_DIR" >"$run/sqlserver.log" 2>&1 &
echo $! > "$run/sqlserver.pid"
fastcgi-mono-server4 --applications=/:"$root/Web" --socket=tcp:127.0.0.1:$FCGI_PORT >"$run/fastcgi.log" 2>&1 &
echo $! > "$run/fastcgi.pid"
cat > "$run/nginx.conf" <<CONF
daemon off; pid $run/nginx.pid.unused; error_log $run/nginx-error.log;
events { worker_connections 256; }
http {
  access_log off; charset utf-8; client_max_body_size 50m; client_body_temp_path $run/body; fastcgi_temp_path $run/fcgi;
  proxy_temp_path $run/proxy; uwsgi_temp_path $run/uwsgi; scgi_temp_path $run/scgi;
  include /etc/nginx/mime.types;
  server {
    listen 127.0.0.1:$WEB_PORT;
    location / {
      root $root/Web; index pLogin.aspx;
      fastcgi_pass 127.0.0.1:$FCGI_PORT; include /etc/nginx/fastcgi_params;
      fastcgi_param PATH_INFO ""; fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
    }
  }
}
CONF
nginx -c "$run/nginx.conf" >"$run/nginx.log" 2>&1 &
echo $! > "$run/nginx.pid"
for i in $(seq 120); do
  curl -s -o /dev/null "http://127.0.0.1:$WEB_PORT/pSetAppLock.aspx" && break; sleep 0.5
done
echo "http://127.0.0.1:$WEB_PORT/Management.aspx?ID=1  (setup)   http://127.0.0.1:$WEB_PORT/pLogin.aspx  (login)"
