#!/bin/bash
# bash run.sh test: builds and runs the tests. bash run.sh example: runs the example.
# Each installs and starts PostgreSQL when needed and gives the run a fresh database.
set -e
cd "$(dirname "$0")"
command -v pg_ctlcluster >/dev/null || { apt-get update && apt-get install -y postgresql; }
read -r versao cluster _ estado _ < <(pg_lsclusters -h | head -1)
# A cluster that is down leaves no live socket lock: one left by a restored machine is stale.
[ "$estado" = online ] || { rm -f /var/run/postgresql/.s.PGSQL.*.lock; pg_ctlcluster "$versao" "$cluster" start; }

banco() {
    runuser -u postgres -- psql -q -c "ALTER USER postgres PASSWORD 'postgres'" \
        -c "DROP DATABASE IF EXISTS $1" -c "CREATE DATABASE $1"
}

case "$1" in
test)
    banco evimail_test
    dotnet test Evimail.slnx
    ;;
example)
    banco evimail
    python3 -W ignore -m smtpd -n -c DebuggingServer localhost:25 > /dev/null &
    trap 'kill $!' EXIT
    dotnet run --project example
    ;;
*)
    echo "uso: bash run.sh test|example" >&2
    exit 2
    ;;
esac
