#!/bin/bash
# 安裝所需套件、建置，啟動 PostgreSQL、SQL Server 替代品、fastcgi-mono-server4 與 nginx。
# 用法：./run.sh 啟動網站；./run.sh test 啟動後執行測試，再停止所啟動的服務。
set -e
cd "$(dirname "$0")"
ROOT=$PWD
# 埠設定（SQL Server 的埠在 src/Web.config 的連線字串）
HTTP_PORT=8080
FASTCGI_PORT=9000
SQL_PORT=$(grep -o 'Data Source=127.0.0.1,[0-9]*' src/Web.config | cut -d, -f2)
DB=assigndep
RUN=/tmp/uiassigndep
mkdir -p $RUN
export MONO_IOMAP=all

# Debian 套件
NEED=""
for p in mono-devel mono-fastcgi-server4 nginx-light postgresql curl; do dpkg -s $p >/dev/null 2>&1 || NEED="$NEED $p"; done
if [ -n "$NEED" ]; then
    apt-get update -qq
    DEBIAN_FRONTEND=noninteractive apt-get install -y -qq $NEED >/dev/null
fi

# 建置（NuGet 套件於 restore 時取得）
dotnet build src/UIAssignDepWeb.vbproj -nologo -v q
dotnet build stubs/SqlServer/SqlServer.vbproj -nologo -v q -o $RUN/sqlserver

stop() {
    nginx -c $RUN/nginx.conf -s stop 2>/dev/null || true
    for f in $RUN/sqlserver.pid $RUN/fastcgi.pid; do
        [ -f $f ] && kill $(cat $f) 2>/dev/null || true
        rm -f $f
    done
}
stop

# PostgreSQL
pg_ctlcluster $(ls /etc/postgresql | tail -1) main start >/dev/null 2>&1 || true
su postgres -c "psql -tAc \"SELECT 1 FROM pg_roles WHERE rolname = '$DB'\"" | grep -q 1 ||
    su postgres -c "psql -qc \"CREATE ROLE $DB LOGIN PASSWORD '$DB'\""
su postgres -c "psql -tAc \"SELECT 1 FROM pg_database WHERE datname = '$DB'\"" | grep -q 1 ||
    su postgres -c "createdb -E UTF8 -T template0 -O $DB $DB"

wait_for() { for i in $(seq 1 120); do curl -sf -o /dev/null "$1" && return 0; sleep 1; done; echo "timeout: $1"; exit 1; }

# SQL Server 替代品，然後載入結構與範例資料
dotnet $RUN/sqlserver/SqlServer.dll $SQL_PORT "Host=127.0.0.1;Username=$DB;Password=$DB;Database=$DB" > $RUN/sqlserver.log 2>&1 &
echo $! > $RUN/sqlserver.pid
for i in $(seq 1 60); do grep -q "stand-in on" $RUN/sqlserver.log && break; sleep 1; done
PGPASSWORD=$DB PGOPTIONS="-c client_min_messages=warning" psql -h 127.0.0.1 -U $DB -d $DB -q -v ON_ERROR_STOP=1 -f src/App_Data/schema.sql -f src/App_Data/sample.sql

# fastcgi-mono-server4（stubs/bin 的 vbnc 在 PATH 最前）與 nginx
PATH=$ROOT/stubs/bin:$PATH fastcgi-mono-server4 /applications=/:$ROOT/src /socket=tcp:127.0.0.1:$FASTCGI_PORT > $RUN/fastcgi.log 2>&1 &
echo $! > $RUN/fastcgi.pid
sed "s|@RUN@|$RUN|g; s|@ROOT@|$ROOT|; s|@HTTP_PORT@|$HTTP_PORT|; s|@FASTCGI_PORT@|$FASTCGI_PORT|" nginx.conf > $RUN/nginx.conf
nginx -c $RUN/nginx.conf
URL=http://127.0.0.1:$HTTP_PORT
wait_for $URL/Default.aspx?mod=1

if [ "$1" = test ]; then
    trap stop EXIT
    SITE_URL=$URL dotnet test tests/UIAssignDepWeb.Tests.vbproj -nologo
else
    echo "$URL/Default.aspx?mod=1"
fi
