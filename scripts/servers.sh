#!/usr/bin/env bash
# Starts the replacement database servers on 127.0.0.1 and loads every part's database script
# (NNN_*/db/*.sql, as root), or stops them: scripts/servers.sh start|stop
# MariaDB stands in for SQL Server (Spotlight) and serves the ODBC proxies; a running server is reused.
# DB_DIR and DB_PORT (default /tmp/enterprise-db, 3306) let a second server run beside the first.
set -eu
cd "$(dirname "$0")/.."
D=${DB_DIR:-/tmp/enterprise-db}
SOCK=$D/s.sock
FB=${FB_DIR:-/tmp/enterprise-fb}
case "${1:-start}" in
stop)
    [ -f $D/m.pid ] && kill "$(cat $D/m.pid)" 2>/dev/null || true
    [ -f $FB/fb.pid ] && kill "$(cat $FB/fb.pid)" 2>/dev/null || true
    exit 0 ;;
esac
if ! mariadb-admin --socket=$SOCK ping >/dev/null 2>&1; then
    rm -rf $D; mkdir -p $D; chown mysql:mysql $D
    mariadb-install-db --no-defaults --user=mysql --datadir=$D/data --auth-root-authentication-method=normal \
        --skip-test-db --lower-case-table-names=1 >$D/install.log 2>&1
    setsid /usr/sbin/mariadbd --no-defaults --user=mysql --datadir=$D/data --socket=$SOCK --pid-file=$D/m.pid \
        --bind-address=127.0.0.1 --port=${DB_PORT:-3306} --skip-name-resolve --lower-case-table-names=1 \
        --character-set-server=utf8mb4 --collation-server=utf8mb4_general_ci \
        --sql-mode=MSSQL,STRICT_TRANS_TABLES </dev/null >$D/mariadbd.log 2>&1 &
    for i in $(seq 100); do mariadb-admin --socket=$SOCK ping >/dev/null 2>&1 && break; sleep 0.1; done
fi
for f in $(ls */db/*.sql 2>/dev/null); do
    mariadb --socket=$SOCK -uroot < "$f"
done
# Spotlight (007) logs in through the ODBC data source "spotlight" on this server (named
# spotlight-<port> when DB_PORT is not 3306).
DSN=spotlight; [ "${DB_PORT:-3306}" = 3306 ] || DSN=spotlight-$DB_PORT
printf '[%s]\nDriver=MariaDB Unicode\nServer=127.0.0.1\nPort=%s\nDatabase=spotlight\nOPTION=2\n' $DSN ${DB_PORT:-3306} |
    odbcinst -i -s -l -r >/dev/null

# Firebird 3 (Debian's firebird3.0-server) serves 003's proxies on 127.0.0.1:3050; a running server is
# reused. SYSDBA's password is FB_PASSWORD (default masterkey); databases and backups go in FB_DIR.
FB_PASSWORD=${FB_PASSWORD:-masterkey}
fb_up() { (exec 3<>/dev/tcp/127.0.0.1/3050) 2>/dev/null; }
mkdir -p $FB /tmp/firebird /run/firebird3.0 /var/lib/firebird/3.0/data
if ! fb_up; then
    echo "create or alter user SYSDBA password '$FB_PASSWORD' using plugin Srp; commit;" |
        isql-fb -q -user SYSDBA /var/lib/firebird/3.0/system/security3.fdb
    sed -i -E '/^\s*RemoteBindAddress\s*=/d' /etc/firebird/3.0/firebird.conf
    echo 'RemoteBindAddress = 127.0.0.1' >> /etc/firebird/3.0/firebird.conf
    chown -R firebird:firebird /tmp/firebird /run/firebird3.0 /var/lib/firebird/3.0
    setsid setpriv --reuid=firebird --regid=firebird --init-groups /usr/sbin/firebird </dev/null >$FB/firebird.log 2>&1 &
    echo $! >$FB/fb.pid
    for i in $(seq 100); do fb_up && break; sleep 0.1; done
fi
chown firebird:firebird $FB
