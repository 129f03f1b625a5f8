#!/usr/bin/env bash
# Starts the booking web application on 127.0.0.1: the SQL Server stand-in, the mail sink, the
# directory (slapd), the DingTalk and WeCom stand-in, fastcgi-mono-server4 with the site root and
# nginx in front of it. Ctrl-C stops them all.
# Build first (dotnet build Book.sln). Settings by environment: SITE (site root), RUN (data and
# logs), PORT (web), DB_PORT, SMTP_PORT and EWS_PORT (as set in the site's
# app_data/email.xml), LDAP_PORT (the directory, as web.config's ldappath says) and API_PORT
# (the DingTalk and WeCom stand-in, as app_data/dd_config.xml and qywx_config.xml say).
set -euo pipefail
ROOT=$(cd "$(dirname "$0")/.." && pwd)
SITE=${SITE:-$ROOT/src/Book}
RUN=${RUN:-$ROOT/.run}
PORT=${PORT:-8080}
DB_PORT=${DB_PORT:-14330}
SMTP_PORT=${SMTP_PORT:-8025}
LDAP_PORT=${LDAP_PORT:-3389}
API_PORT=${API_PORT:-18090}
EWS_PORT=${EWS_PORT:-18091}
mkdir -p "$RUN/db"
trap 'trap - EXIT INT TERM; kill 0' EXIT INT TERM

dotnet "$ROOT/stubs/SqlServer/bin/Debug/net10.0/SqlServer.dll" "$DB_PORT" "$RUN/db" > "$RUN/sqlserver.log" 2>&1 &
/usr/bin/python3 -u -m aiosmtpd -n -l "127.0.0.1:$SMTP_PORT" > "$RUN/mail.log" 2>&1 &
# the directory, loaded afresh from the LDIF at each start
rm -rf "$RUN/ldap" && mkdir -p "$RUN/ldap/data"
sed -e "s|@RUN@|$RUN|g" "$ROOT/stubs/ldap/slapd.conf" > "$RUN/ldap/slapd.conf"
slapadd -q -f "$RUN/ldap/slapd.conf" -l "$ROOT/stubs/ldap/directory.ldif"
slapd -d 0 -f "$RUN/ldap/slapd.conf" -h "ldap://127.0.0.1:$LDAP_PORT/" > "$RUN/slapd.log" 2>&1 &
/usr/bin/python3 -u "$ROOT/stubs/OpenApi/openapi.py" "$API_PORT" > "$RUN/openapi.log" 2>&1 &
/usr/bin/python3 -u "$ROOT/stubs/Ews/ews.py" "$EWS_PORT" > "$RUN/ews.log" 2>&1 &
# Debian's fastcgi-mono-server4, run from a copy with a config that keeps an exception on a
# library's own thread (Mono's LDAP reader, as its connection closes) from ending the server.
# Mono's own restart after a web.config change drops the requests that come while the old
# application domain unloads (they wait for nginx's timeout), and a restarted domain can end the
# process. So the server watches no files (MONO_MANAGED_WATCHER=disabled), and a change of
# web.config or bin/ hands the socket that nginx connects to over to a spare server, started
# beforehand by spawn-fcgi on a socket of its own; it reads the site at its first request. The old
# server ends once it holds no request, or after the minute that nginx waits for an answer.
cp /usr/lib/mono/4.5/fastcgi-mono-server4.exe "$RUN/"
echo '<configuration><runtime><legacyUnhandledExceptionPolicy enabled="1"/></runtime></configuration>' \
  > "$RUN/fastcgi-mono-server4.exe.config"
spare() {
  rm -f "$RUN/fastcgi.new"
  MONO_MANAGED_WATCHER=disabled spawn-fcgi -n -M 0666 -s "$RUN/fastcgi.new" -- \
    /usr/bin/mono "$RUN/fastcgi-mono-server4.exe" "/applications=/:$SITE/" /socket=pipe >> "$RUN/fastcgi.log" 2>&1 &
  spare=$!
  while [ ! -S "$RUN/fastcgi.new" ]; do sleep 0.02; done
}
swap() {
  mv -f "$RUN/fastcgi.new" "$RUN/fastcgi.sock"
  server=$spare
}
retire() {
  sleep 1
  for i in $(seq 120); do
    ss -xHp state established | grep -q "pid=$1," || break
    sleep 0.5
  done
  kill "$1"
}
spare; swap; spare
inotifywait -mq -e close_write,moved_to,delete --format '%w%f' "$SITE" "$SITE/bin" | while read -r file; do
  [[ $file == "$SITE/web.config" || $file == "$SITE/bin/"* ]] || continue
  old=$server
  swap
  retire "$old" &
  spare
done &
sed -e "s|@RUN@|$RUN|g" -e "s|@SITE@|$SITE|g" -e "s|@PORT@|$PORT|g" -e "s|@USER@|$(id -un) $(id -gn)|" \
  "$ROOT/host/nginx.conf" > "$RUN/nginx.conf"
nginx -c "$RUN/nginx.conf" &
echo "Booking site: http://127.0.0.1:$PORT/ (first time: http://127.0.0.1:$PORT/Install/Default.aspx, server 127.0.0.1,$DB_PORT)"
wait
