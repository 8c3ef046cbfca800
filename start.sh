#!/usr/bin/env bash
# Starts the parking enforcement web services at http://127.0.0.1:8080/<Service>.asmx: installs what is
# missing, builds, starts MariaDB (loading db/schema.sql afresh), the SQL Server stand-in, the SMTP
# server, fastcgi-mono-server4 and nginx. Their PIDs go to run/pids.
#   bash start.sh         start (what an earlier start left running is stopped first)
#   bash start.sh stop    stop what it started
set -euo pipefail
cd "$(dirname "$0")"
ROOT=$PWD
RUN=$ROOT/run
export DOTNET_CLI_TELEMETRY_OPTOUT=1 DOTNET_NOLOGO=1

stop() {
  [ -f "$RUN/pids" ] || return 0
  local pids alive
  pids=$(cat "$RUN/pids")
  rm -f "$RUN/pids"
  kill $pids 2>/dev/null || true
  for _ in $(seq 60); do
    alive=0
    for pid in $pids; do kill -0 "$pid" 2>/dev/null && alive=1; done
    [ $alive = 0 ] && return 0
    sleep 0.5
  done
}
stop
[ "${1:-}" = stop ] && exit 0

need=()
for pkg in mono-complete mono-fastcgi-server4 nginx mariadb-server python3-aiosmtpd curl; do
  dpkg -s "$pkg" >/dev/null 2>&1 || need+=("$pkg")
done
if [ ${#need[@]} -gt 0 ]; then
  apt-get update -q
  DEBIAN_FRONTEND=noninteractive apt-get install -y -q "${need[@]}"
fi

dotnet build ASP/App.vbproj -c Release -v q -nologo
dotnet build stubs/SqlServer/SqlServer.vbproj -c Release -v q -nologo -o "$RUN/sqlserver"

mkdir -p "$RUN" logs/mail/cur logs/mail/new logs/mail/tmp
started() { echo "$1" >> "$RUN/pids"; }
wait_for() { for _ in $(seq 120); do eval "$1" >/dev/null 2>&1 && return 0; sleep 0.5; done; echo "not ready: $1" >&2; return 1; }

# MariaDB, in a data folder of its own on 127.0.0.1:3307.
[ -d "$RUN/mysql/mysql" ] || mariadb-install-db --datadir="$RUN/mysql" --auth-root-authentication-method=normal --user=root > "$RUN/mariadb-install.log"
mariadbd --datadir="$RUN/mysql" --socket="$RUN/mysql.sock" --bind-address=127.0.0.1 --port=3307 --user=root \
  --pid-file="$RUN/mysql.pid" > "$RUN/mariadb.log" 2>&1 &
started $!
wait_for "mariadb -S '$RUN/mysql.sock' -u root -e 'SELECT 1'"
mariadb -S "$RUN/mysql.sock" -u root < db/schema.sql

# The SQL Server stand-in on 127.0.0.1:1433 (web.config's connection string), over that database.
dotnet "$RUN/sqlserver/SqlServer.dll" 1433 "Server=127.0.0.1;Port=3307;User ID=root;Database=torriza" > "$RUN/sqlserver.log" 2>&1 &
started $!

# SMTP on 127.0.0.1:2525 (web.config's SMTPSrv and SMTP_PORT); mail lands in logs/mail.
/usr/bin/python3 -m aiosmtpd -n -l 127.0.0.1:2525 -c aiosmtpd.handlers.Mailbox "$ROOT/logs/mail" > "$RUN/smtp.log" 2>&1 &
started $!

# The site, started in logs/ so that web.config's log file names land there.
cd "$ROOT/logs"
fastcgi-mono-server4 /applications=/:"$ROOT/site" /socket=tcp:127.0.0.1:9000 > "$RUN/fastcgi.log" 2>&1 &
started $!
cd "$ROOT"
cat > "$RUN/nginx.conf" <<EOF
worker_processes 1;
pid $RUN/nginx.pid;
error_log $RUN/nginx-error.log;
events {}
http {
  access_log off;
  server {
    listen 127.0.0.1:8080;
    root $ROOT/site;
    location / {
      include /etc/nginx/fastcgi_params;
      fastcgi_param PATH_INFO "";
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
      fastcgi_pass 127.0.0.1:9000;
    }
  }
}
EOF
nginx -c "$RUN/nginx.conf" -p "$RUN" -g 'daemon off;' 2> "$RUN/nginx-start.log" &
started $!
wait_for "curl -sf 'http://127.0.0.1:8080/OnlineAppeal.asmx?WSDL'"

echo "The web services are up:"
for f in site/*.asmx; do echo "  http://127.0.0.1:8080/$(basename "$f")"; done
