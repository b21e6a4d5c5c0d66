#!/bin/bash
# Starts what MonitorOC needs on this machine: the X display under Xvfb and the stand-ins in stubs/.
# Each is started once; running the script again leaves running ones alone.
cd "$(dirname "$0")"
export DISPLAY=${DISPLAY:-:99}
if ! xdpyinfo -display "$DISPLAY" >/dev/null 2>&1; then
    Xvfb "$DISPLAY" -screen 0 1280x1024x24 >/dev/null 2>&1 &
    for i in $(seq 50); do xdpyinfo -display "$DISPLAY" >/dev/null 2>&1 && break; sleep 0.2; done
fi

# PostgreSQL behind the SQL Server stand-in: a cluster of its own on 127.0.0.1:5433, loaded anew
# with stubs/SqlServer/schema.sql each time it starts.
PGBIN=$(ls -d /usr/lib/postgresql/*/bin | tail -1)
PGDATA=/tmp/monitoroc-pg
if ! "$PGBIN/pg_isready" -q -h 127.0.0.1 -p 5433; then
    if [ ! -f "$PGDATA/PG_VERSION" ]; then
        mkdir -p "$PGDATA" && chown postgres "$PGDATA"
        su postgres -c "$PGBIN/initdb -D $PGDATA -A trust -U postgres" >/dev/null
    fi
    su postgres -c "$PGBIN/pg_ctl -D $PGDATA -l $PGDATA/log -w -o '-p 5433 -k /tmp -c listen_addresses=127.0.0.1' start" >/dev/null
    psql -q -h 127.0.0.1 -p 5433 -U postgres -c "drop database if exists monitoroc" -c "create database monitoroc" postgres
    psql -q -v ON_ERROR_STOP=1 -h 127.0.0.1 -p 5433 -U postgres -f SqlServer/schema.sql monitoroc || exit 1
fi

# The SQL Server stand-in on 127.0.0.1:1433.
if ! (exec 3<>/dev/tcp/127.0.0.1/1433) 2>/dev/null; then
    dotnet build -v q -nologo SqlServer/SqlServer.vbproj >/dev/null || exit 1
    nohup dotnet SqlServer/bin/Debug/net10.0/SqlServer.dll 1433 >/tmp/monitoroc-sqlserver.log 2>&1 &
    for i in $(seq 50); do (exec 3<>/dev/tcp/127.0.0.1/1433) 2>/dev/null && break; sleep 0.2; done
fi
