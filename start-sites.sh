#!/usr/bin/env bash
# Builds and starts both web sites: fp on http://127.0.0.1:8080 and LinkChat on http://127.0.0.1:8081,
# each served by fastcgi-mono-server4 behind nginx, with their PostgreSQL databases.
# Stays in the foreground until Ctrl+C; with --background it returns once both sites answer.
set -e
root=$(cd "$(dirname "$0")" && pwd)
run="$root/.run"
need=""
for p in mono-complete mono-fastcgi-server4 nginx-light libmono-microsoft-web-infrastructure1.0-cil postgresql; do
  dpkg -s "$p" >/dev/null 2>&1 || need="$need $p"
done
[ -z "$need" ] || { apt-get update -q && DEBIAN_FRONTEND=noninteractive apt-get install -y -q $need; }

sites="FP:fp:9001:8080 LinkChat:linkchat:9002:8081"
for site in $sites; do
  IFS=: read -r dir db fcgi http <<<"$site"
  dotnet build "$root/src/$dir" -nologo -v q
done

# PostgreSQL on 127.0.0.1, one database per site, made from the script that ships with the site
pg_lsclusters -h | grep -q ' online' || pg_ctlcluster 15 main start
psql_() { su postgres -c "psql -v ON_ERROR_STOP=1 -qtA $*"; }
[ "$(psql_ "-c \"SELECT 1 FROM pg_roles WHERE rolname='web'\"")" = 1 ] || psql_ "-c \"CREATE ROLE web LOGIN PASSWORD 'web'\""
for site in $sites; do
  IFS=: read -r dir db fcgi http <<<"$site"
  if [ "$(psql_ "-c \"SELECT 1 FROM pg_database WHERE datname='$db'\"")" != 1 ]; then
    psql_ "-c \"CREATE DATABASE $db OWNER web\""
    PGPASSWORD=web psql -h 127.0.0.1 -U web -d "$db" -v ON_ERROR_STOP=1 -q -f "$root/src/$dir/App_Data/$db.sql"
  fi
done

# the servers: a fastcgi-mono-server4 per site, one nginx in front
mkdir -p "$run"
for pid in "$run"/*.pid; do [ -f "$pid" ] && kill "$(cat "$pid")" 2>/dev/null || true; rm -f "$pid"; done
sleep 1
servers=""
for site in $sites; do
  IFS=: read -r dir db fcgi http <<<"$site"
  fastcgi-mono-server4 /applications=/:"$root/src/$dir" /socket=tcp:127.0.0.1:$fcgi >"$run/$db.log" 2>&1 &
  echo $! >"$run/$db.pid"
  servers="$servers server { listen 127.0.0.1:$http; root $root/src/$dir; location / { fastcgi_pass 127.0.0.1:$fcgi;
    include /etc/nginx/fastcgi_params; fastcgi_param PATH_INFO \"\"; fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name; } }"
done
cat >"$run/nginx.conf" <<CONF
pid $run/nginx.pid;
error_log $run/nginx-error.log;
events {}
http { access_log off; client_max_body_size 20m; $servers }
CONF
nginx -c "$run/nginx.conf"

for site in $sites; do
  IFS=: read -r dir db fcgi http <<<"$site"
  for i in $(seq 120); do
    case $(curl -s -o /dev/null -w '%{http_code}' -m 60 "http://127.0.0.1:$http/Home/About") in 000|502) ;; *) break ;; esac
    sleep 1
  done
  echo "$dir: http://127.0.0.1:$http/"
done
[ "$1" = "--background" ] && exit 0
trap 'for pid in "$run"/*.pid; do kill "$(cat "$pid")" 2>/dev/null; rm -f "$pid"; done' EXIT
wait
