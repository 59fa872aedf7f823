#!/usr/bin/env bash
# Starts the sample sites: installs what is missing, starts MariaDB and loads db/northwind.sql
# when the database is absent, builds, and serves 001 on 127.0.0.1:8081, 003 on :8082 and
# 004 on :8083 (nginx in front of fastcgi-mono-server4).
#   ./run.sh          start and wait; Ctrl-C stops what it started
#   ./run.sh start    start and return
#   ./run.sh stop     stop what a start left running
set -eu
cd "$(dirname "$0")"
root=$PWD
state=$root/.run
sites="8081:001_SydeNixVBSample 8082:003_SydeNix2002VBSample 8083:004_SydeNixCSSampleSamples"

stop() {
  pids=""
  for f in "$state"/nginx.pid "$state"/mono-*.pid; do
    [ -f "$f" ] && pids="$pids $(cat "$f")" && rm -f "$f"
  done
  [ -n "$pids" ] && kill $pids 2>/dev/null
  # wait until they are gone, so that their ports are free for the next start
  for i in $(seq 30); do
    alive=""; for p in $pids; do kill -0 "$p" 2>/dev/null && alive=1; done
    [ -z "$alive" ] && break; sleep 0.5
  done
  return 0
}
if [ "${1:-}" = stop ]; then stop; exit 0; fi

missing=""
for p in mono-complete mono-fastcgi-server4 nginx mariadb-server; do
  dpkg -s "$p" >/dev/null 2>&1 || missing="$missing $p"
done
if [ -n "$missing" ]; then
  apt-get update -qq
  DEBIAN_FRONTEND=noninteractive apt-get install -y -qq $missing >/dev/null
fi

# SQL Server's table names ignore case, and the samples write them in any case ("products").
cnf=/etc/mysql/mariadb.conf.d/60-northwind.cnf
if [ ! -f "$cnf" ]; then
  printf '[mysqld]\nlower_case_table_names=1\n' > "$cnf"
  mariadb-admin ping >/dev/null 2>&1 && service mariadb stop >/dev/null 2>&1
fi
if ! mariadb-admin ping >/dev/null 2>&1; then
  service mariadb start >/dev/null 2>&1 || (mysqld_safe >/dev/null 2>&1 &)
  for i in $(seq 60); do mariadb-admin ping >/dev/null 2>&1 && break; sleep 1; done
fi
mariadb -e "USE Northwind" 2>/dev/null || mariadb < db/northwind.sql

dotnet build "$root/Dorrimex.sln" -nologo -v q -clp:NoSummary

stop
mkdir -p "$state"
conf=$state/nginx.conf
{
  echo "pid $state/nginx.pid; error_log $state/nginx-error.log; events {}"
  echo "http { access_log off; client_body_temp_path $state; fastcgi_temp_path $state; charset utf-8;"
  for s in $sites; do
    port=${s%%:*}; dir=${s#*:}
    echo "server { listen 127.0.0.1:$port; root $root/$dir/src; location / {"
    echo "  include /etc/nginx/fastcgi_params; fastcgi_param PATH_INFO \"\";"
    echo "  fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name; fastcgi_pass 127.0.0.1:1$port; } }"
  done
  echo "}"
} > "$conf"
export MONO_IOMAP=all
for s in $sites; do
  port=${s%%:*}; dir=${s#*:}
  fastcgi-mono-server4 --applications=/:"$root/$dir/src" --socket=tcp:127.0.0.1:1$port \
    >"$state/mono-$port.log" 2>&1 &
  echo $! > "$state/mono-$port.pid"
done
nginx -c "$conf"
for s in $sites; do
  port=${s%%:*}
  for i in $(seq 120); do
    [ "$(curl -s -o /dev/null -w '%{http_code}' "http://127.0.0.1:$port/")" != 502 ] && break; sleep 1
  done
  echo "serving http://127.0.0.1:$port/ (${s#*:})"
done

if [ "${1:-}" != start ]; then
  trap 'stop; exit 0' INT TERM
  echo "Ctrl-C stops the sites."
  while true; do sleep 3600 & wait $!; done
fi
