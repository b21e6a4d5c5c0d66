#!/bin/bash
# Starts what MonitorOC needs on this machine: the X display under Xvfb with a window manager, and
# the stand-ins in stubs/.
# Each is started once; running the script again leaves running ones alone.
cd "$(dirname "$0")"
listening() { (exec 3<>/dev/tcp/127.0.0.1/$1) 2>/dev/null; }
await_port() { for i in $(seq 50); do listening $1 && break; sleep 0.2; done; }
export DISPLAY=${DISPLAY:-:99}
if ! xdpyinfo -display "$DISPLAY" >/dev/null 2>&1; then
    Xvfb "$DISPLAY" -screen 0 1280x1024x24 >/dev/null 2>&1 &
    for i in $(seq 50); do xdpyinfo -display "$DISPLAY" >/dev/null 2>&1 && break; sleep 0.2; done
fi
# A window manager, so that windows get their frame and can be minimised.
pgrep -x openbox >/dev/null || (openbox >/dev/null 2>&1 &)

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
if ! listening 1433; then
    dotnet build -v q -nologo SqlServer/SqlServer.vbproj >/dev/null || exit 1
    nohup dotnet SqlServer/bin/Debug/net10.0/SqlServer.dll 1433 >/tmp/monitoroc-sqlserver.log 2>&1 &
    await_port 1433
fi

# The SMTP stand-in on 127.0.0.1:587, its certificate (for the name localhost, which Mono's TLS
# checks) made once and trusted by Mono; mail lands in /tmp/monitoroc-mail.
if ! listening 587; then
    CERTS=/tmp/monitoroc-certs
    if [ ! -f $CERTS/smtp.crt ]; then
        mkdir -p $CERTS
        openssl req -x509 -newkey rsa:2048 -sha256 -days 3650 -nodes -subj "/CN=localhost" \
            -addext "subjectAltName=DNS:localhost" -addext "basicConstraints=critical,CA:TRUE" \
            -keyout $CERTS/smtp.key -out $CERTS/smtp.crt 2>/dev/null
        cert-sync $CERTS/smtp.crt >/dev/null
    fi
    nohup /usr/bin/python3 Smtp/smtp_server.py $CERTS/smtp.crt $CERTS/smtp.key /tmp/monitoroc-mail 587 >/tmp/monitoroc-smtp.log 2>&1 &
    await_port 587
fi

# The FTP stand-in on 127.0.0.1:2121 with the program's two accounts; their folders are
# /tmp/monitoroc-ftp/<account>, with the folders the program's addresses name.
if ! listening 2121; then
    FTPROOT=/tmp/monitoroc-ftp
    mkdir -p "$FTPROOT/ftpuser@supplier.example/resguardos" "$FTPROOT/ftpuser@ftp.example/FacProvPagadas" \
             "$FTPROOT/ftpuser@ftp.example/resguardos/Resguardos"
    nohup /usr/bin/python3 Ftp/ftp_server.py $FTPROOT 2121 'ftpuser@supplier.example:<FTP_PASSWORD>' \
        'ftpuser@ftp.example:<FTP_PASSWORD>' >/tmp/monitoroc-ftp.log 2>&1 &
    await_port 2121
fi

# The shared folders the code names, as local folders (MONO_IOMAP=all maps \\host\share\x to
# /host/share/x).
mkdir -p "/192.168.1.104/EdcConnect/JALVAVIA/REMADV/INF" "/192.168.1.104/F/Beldavan 2020/InfResguardos" \
         "/192.168.1.104/F/Beldavan 2020/FacturasProv_Pagadas" "/192.168.1.104/F/Beldavan 2020/Compras/Reportes ANA/Procesado" \
         "/192.168.1.194/Programs/CUSTOM/CrearCxP/Dalrirel 2019/Relacion FAC Resg/resguardos" \
         "$(cd .. && pwd)/src/bin/Debug/net48/InfResguardos"
