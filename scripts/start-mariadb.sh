#!/usr/bin/env bash
# Starts a private MariaDB on 127.0.0.1:3307 for the tests and the example, installing
# mariadb-server from Debian's packages when it is missing, and makes the user pos/pos.
set -e
data=${POS_MARIADB_DATA:-/tmp/posclearmariadb}
sock=$data/mysqld.sock
if ! command -v mariadbd >/dev/null && [ ! -x /usr/sbin/mariadbd ]; then
    apt-get update
    DEBIAN_FRONTEND=noninteractive apt-get install -y mariadb-server
fi
export PATH=$PATH:/usr/sbin
if ! mariadb-admin --no-defaults --socket="$sock" -uroot ping >/dev/null 2>&1; then
    if [ ! -d "$data/mysql" ]; then
        mkdir -p "$data"
        mariadb-install-db --no-defaults --user=root --datadir="$data" --lower-case-table-names=1 >"$data/install.log"
    fi
    setsid mariadbd --no-defaults --user=root --datadir="$data" --socket="$sock" --port=3307 \
        --bind-address=127.0.0.1 --skip-name-resolve --lower-case-table-names=1 \
        --log-error="$data/error.log" --pid-file="$data/mysqld.pid" </dev/null >/dev/null 2>&1 &
    for i in $(seq 60); do
        mariadb-admin --no-defaults --socket="$sock" -uroot ping >/dev/null 2>&1 && break
        sleep 1
    done
fi
mariadb --no-defaults --socket="$sock" -uroot -e \
    "CREATE USER IF NOT EXISTS 'pos'@'127.0.0.1' IDENTIFIED BY 'pos'; GRANT ALL ON *.* TO 'pos'@'127.0.0.1';"
