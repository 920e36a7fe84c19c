#!/usr/bin/env bash
# Starts the site: the SQL Server stand-in, fastcgi-mono-server4 and nginx, all on 127.0.0.1.
#   ./run.sh          build, start, print the URL      ./run.sh stop    end them by their saved PIDs
# WEB_PORT (8080), DB_PORT (14330) and DATA_DIR (.data) may be set from outside.
# For the mail jobs (when python3-aiosmtpd and dovecot are installed): SMTP on SMTP_PORT (2525)
# writes every message to one Maildir, which dovecot serves over POP3 (POP3_PORT, 1110) and IMAP
# (143, the port the code uses) to the user dabir@localhost, password dabir.
set -u
root=$(cd "$(dirname "$0")" && pwd)
run="$root/.data/run"
WEB_PORT=${WEB_PORT:-8080}; DB_PORT=${DB_PORT:-14330}; FCGI_PORT=${FCGI_PORT:-9000}
SMTP_PORT=${SMTP_PORT:-2525}; POP3_PORT=${POP3_PORT:-1110}
DATA_DIR=${DATA_DIR:-$root/.data/db}
stop() {
  for p in nginx fastcgi sqlserver smtp dovecot; do
    [ -f "$run/$p.pid" ] && kill "$(cat "$run/$p.pid")" 2>/dev/null; rm -f "$run/$p.pid"
  done
}
if [ "${1:-}" = stop ]; then stop; echo "stopped"; exit 0; fi
stop
mkdir -p "$run" "$DATA_DIR" "$root/Web/App_Data" "$root/Web/Filemine" "$root/Web/layouts" "$root/Web/accactive" "$root/Web/Downloads"
dotnet build "$root/Automation.sln" -nologo -v q 2>&1 | grep -E " error |rror\(s\)" | sort -u
[ "${PIPESTATUS[0]}" -eq 0 ] || { echo "build failed"; exit 1; }
cat > "$root/Web/App_Data/local.config" <<CFG
<appSettings>
  <add key="DatabaseServerAdd" value="127.0.0.1,$DB_PORT" />
  <add key="WebServerAdd" value="127.0.0.1:$WEB_PORT" />
  <add key="ServerPath" value="$root/Web/" />
  <add key="ServerTmpPath" value="$root/Web/Filemine/" />
  <add key="ServerDownloadPath" value="$root/Web/Downloads/" />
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
if /usr/bin/python3 -c "import aiosmtpd" 2>/dev/null && command -v dovecot >/dev/null; then
  mail="$DATA_DIR/mail"; mkdir -p "$mail/Maildir/new" "$mail/Maildir/cur" "$mail/Maildir/tmp" "$run/dovecot"
  mu=$(id -un); [ "$(id -u)" = 0 ] && mu=mail
  chmod a+x "$DATA_DIR"; chmod -R 777 "$mail"; chown -R "$mu" "$mail"
  (umask 000; exec /usr/bin/python3 -m aiosmtpd -n -l "127.0.0.1:$SMTP_PORT" -c aiosmtpd.handlers.Mailbox "$mail/Maildir" >"$run/smtp.log" 2>&1) &
  echo $! > "$run/smtp.pid"
  echo "dabir@localhost:{PLAIN}dabir" > "$run/dovecot.passwd"
  [ "$(id -u)" = 0 ] && users="" || users="default_internal_user = $mu
default_login_user = $mu
default_internal_group = $(id -gn)"
  cat > "$run/dovecot.conf" <<CONF
base_dir = $run/dovecot
state_dir = $run/dovecot
log_path = $run/dovecot.log
$users
protocols = pop3 imap
listen = 127.0.0.1
ssl = no
disable_plaintext_auth = no
first_valid_uid = 1
mail_location = maildir:$mail/Maildir
pop3_uidl_format = %08Xu%08Xv
passdb {
  driver = passwd-file
  args = $run/dovecot.passwd
}
userdb {
  driver = static
  args = uid=$mu gid=$(id -gn "$mu") home=$mail
}
service pop3-login {
  inet_listener pop3 {
    port = $POP3_PORT
  }
  inet_listener pop3s {
    port = 0
  }
}
service imap-login {
  inet_listener imaps {
    port = 0
  }
}
CONF
  dovecot -F -c "$run/dovecot.conf" >"$run/dovecot.out" 2>&1 &
  echo $! > "$run/dovecot.pid"
fi
echo "http://127.0.0.1:$WEB_PORT/Management.aspx?ID=1  (setup)   http://127.0.0.1:$WEB_PORT/pLogin.aspx  (login)"
