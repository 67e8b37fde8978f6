#!/usr/bin/env bash
# Starts and stops the SQL Server stand-in: a throwaway PostgreSQL cluster holding the host system's
# tables (stubs/host.sql) and the module's schema (src/AccountReceivable.sql), with the TDS listener
# of stubs/SqlServer in front of it.
#   stubs/sqlserver.sh start [port]   prints the connection string (port: $AR_SQL_PORT or 14391)
#   stubs/sqlserver.sh stop
set -euo pipefail
here=$(cd "$(dirname "$0")" && pwd)
state=$here/.run
port=${2:-${AR_SQL_PORT:-14391}}

stop() {
    [ -f "$state/listener.pid" ] && kill "$(cat "$state/listener.pid")" 2>/dev/null || true
    if [ -f "$state/pgdata" ]; then
        data=$(cat "$state/pgdata")
        runuser -u postgres -- "$(cat "$state/pgbin")/pg_ctl" -D "$data" -m immediate stop >/dev/null 2>&1 || true
        rm -rf "$data"
    fi
    rm -rf "$state"
}

start() {
    stop
    if ! ls -d /usr/lib/postgresql/*/bin >/dev/null 2>&1; then
        apt-get install -y postgresql >&2
    fi
    pgbin=$(ls -d /usr/lib/postgresql/*/bin | sort -V | tail -n 1)
    mkdir -p "$state"
    data=$(mktemp -d /tmp/ar-pg.XXXXXX)
    chown postgres "$data"
    echo "$pgbin" > "$state/pgbin"
    echo "$data" > "$state/pgdata"
    pgport=$((port + 1))
    runuser -u postgres -- "$pgbin/initdb" -D "$data" -A trust -U postgres --no-sync >/dev/null
    runuser -u postgres -- "$pgbin/pg_ctl" -D "$data" -l "$data/log" -w \
        -o "-p $pgport -k $data -c listen_addresses= -c fsync=off" start >/dev/null
    psql="psql -h $data -p $pgport -U postgres -v ON_ERROR_STOP=1 -q"
    $psql -d postgres -c "CREATE DATABASE ar" >/dev/null
    $psql -d ar -f "$here/host.sql" >/dev/null
    $psql -d ar -f "$here/../src/AccountReceivable.sql" >/dev/null
    dotnet build "$here/SqlServer/SqlServerStandIn.vbproj" -nologo -v q -o "$state/bin" >&2
    nohup dotnet "$state/bin/SqlServerStandIn.dll" "$port" \
        "Host=$data;Port=$pgport;Username=postgres;Database=ar;Pooling=false" > "$state/listener.log" 2>&1 &
    echo $! > "$state/listener.pid"
    for _ in $(seq 1 100); do
        if (exec 3<>"/dev/tcp/127.0.0.1/$port") 2>/dev/null; then
            echo "Data Source=127.0.0.1,$port;Initial Catalog=AR;User ID=ar;Password=ar"
            return 0
        fi
        sleep 0.2
    done
    echo "the SQL Server stand-in did not start: see $state/listener.log" >&2
    return 1
}

case "${1:-}" in
    start) start ;;
    stop) stop ;;
    *) echo "usage: $0 start [port] | stop" >&2; exit 2 ;;
esac
