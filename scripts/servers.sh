#!/usr/bin/env bash
# Starts the replacement database servers on 127.0.0.1 and loads every part's database script
# (NNN_*/db/*.sql, as root), or stops them: scripts/servers.sh start|stop
# MariaDB stands in for SQL Server (Spotlight) and serves the ODBC proxies; a running server is reused.
set -eu
cd "$(dirname "$0")/.."
D=${DB_DIR:-/tmp/enterprise-db}
SOCK=$D/s.sock
case "${1:-start}" in
stop)
    [ -f $D/m.pid ] && kill "$(cat $D/m.pid)" 2>/dev/null || true
    exit 0 ;;
esac
if ! mariadb-admin --socket=$SOCK ping >/dev/null 2>&1; then
    rm -rf $D; mkdir -p $D; chown mysql:mysql $D
    mariadb-install-db --no-defaults --user=mysql --datadir=$D/data --auth-root-authentication-method=normal \
        --skip-test-db --lower-case-table-names=1 >$D/install.log 2>&1
    setsid /usr/sbin/mariadbd --no-defaults --user=mysql --datadir=$D/data --socket=$SOCK --pid-file=$D/m.pid \
        --bind-address=127.0.0.1 --port=3306 --skip-name-resolve --lower-case-table-names=1 \
        --character-set-server=utf8mb4 --collation-server=utf8mb4_general_ci \
        --sql-mode=MSSQL,STRICT_TRANS_TABLES </dev/null >$D/mariadbd.log 2>&1 &
    for i in $(seq 100); do mariadb-admin --socket=$SOCK ping >/dev/null 2>&1 && break; sleep 0.1; done
fi
for f in $(ls */db/*.sql 2>/dev/null); do
    mariadb --socket=$SOCK -uroot < "$f"
done
