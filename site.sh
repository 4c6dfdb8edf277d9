#!/usr/bin/env bash
# Builds, starts and stops TfsDemo on http://127.0.0.1:8080/: MariaDB (data in .run/mariadb,
# loaded from db/TfsDemo.sql when new), the SQL Server stand-in on 1433, fastcgi-mono-server4
# serving src/ on 9000, and nginx in front of it.
# Usage: bash site.sh start | stop | test
set -u
cd "$(dirname "$0")"
RUN=$PWD/.run
export MONO_IOMAP=all

waitport() {
  for _ in $(seq 1 90); do
    (exec 3<>"/dev/tcp/127.0.0.1/$1") 2>/dev/null && return 0
    sleep 1
  done
  echo "nothing answers on port $1" >&2
  return 1
}

start() {
  dotnet build src/TfsDemo.vbproj -nologo -v q || return 1
  dotnet build stubs/SqlServer/SqlServer.vbproj -nologo -v q -o "$RUN/sqlserver" || return 1
  mkdir -p "$RUN/tmp"
  local new=""
  if [ ! -d "$RUN/mariadb" ]; then
    mariadb-install-db --user="$(id -un)" --datadir="$RUN/mariadb" --auth-root-authentication-method=normal \
      > "$RUN/mariadb-init.log" 2>&1 || return 1
    new=1
  fi
  mariadbd --user="$(id -un)" --datadir="$RUN/mariadb" --bind-address=127.0.0.1 --port=3306 --skip-name-resolve \
    --socket="$RUN/mariadb.sock" --pid-file="$RUN/mariadb.pid" > "$RUN/mariadb.log" 2>&1 &
  waitport 3306 || return 1
  if [ -n "$new" ]; then
    { cat db/TfsDemo.sql
      echo "CREATE USER 'tfsdemo'@'%' IDENTIFIED BY 'tfsdemo'; GRANT ALL ON TfsDemo.* TO 'tfsdemo'@'%';"
    } | mariadb -uroot --socket="$RUN/mariadb.sock" || { stop; rm -rf "$RUN/mariadb"; return 1; }
  fi
  dotnet "$RUN/sqlserver/SqlServer.dll" > "$RUN/sqlserver.log" 2>&1 &
  echo $! > "$RUN/sqlserver.pid"
  waitport 1433 || return 1
  fastcgi-mono-server4 /applications=/:"$PWD/src" /socket=tcp:127.0.0.1:9000 > "$RUN/fastcgi.log" 2>&1 &
  echo $! > "$RUN/fastcgi.pid"
  waitport 9000 || return 1
  nginx -c "$PWD/nginx.conf" -p "$RUN/" || return 1
  waitport 8080 || return 1
  echo "TfsDemo is served on http://127.0.0.1:8080/Login.aspx"
}

stop() {
  [ -f "$RUN/nginx.pid" ] && nginx -c "$PWD/nginx.conf" -p "$RUN/" -s stop 2>/dev/null
  for p in fastcgi sqlserver mariadb; do
    [ -f "$RUN/$p.pid" ] && kill "$(cat "$RUN/$p.pid")" 2>/dev/null
    rm -f "$RUN/$p.pid"
  done
  sleep 2
}

case "${1:-}" in
  start) start || { stop; exit 1; } ;;
  stop) stop ;;
  test)
    start || { stop; exit 1; }
    dotnet test tests/SiteTests.vbproj -nologo
    rc=$?
    stop
    exit $rc ;;
  *) echo "usage: bash site.sh start|stop|test" >&2; exit 2 ;;
esac
