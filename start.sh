#!/usr/bin/env bash
# Builds the site, starts MariaDB (loading stubs/oracle.sql and the schema into a new database), the FastCGI
# server and nginx, all on 127.0.0.1, and stays up until stopped. What it makes at run time goes to .run/.
set -euo pipefail
cd "$(dirname "$0")"
root=$PWD run=$PWD/.run
dotnet build src/App.vbproj -nologo -v q
mkdir -p "$run/nginx/tmp"
pids=()
trap 'kill "${pids[@]}" 2>/dev/null; wait' EXIT
trap 'exit 130' INT TERM

sql() { mariadb --no-defaults -S "$run/db.sock" -u root "$@"; }
[ -d "$run/db" ] || mariadb-install-db --no-defaults --datadir="$run/db" --user=root > "$run/db-install.log"
mariadbd --no-defaults --datadir="$run/db" --socket="$run/db.sock" --port=3307 --bind-address=127.0.0.1 \
    --sql-mode=ORACLE --lower-case-table-names=1 --user=root --log-error="$run/db.err" & pids+=($!)
until sql -e 'SELECT 1' > /dev/null 2>&1; do kill -0 "${pids[0]}"; sleep 0.5; done
if ! sql -e 'USE cas' 2> /dev/null; then
    sql -e "CREATE DATABASE cas; CREATE USER 'cas'@'127.0.0.1' IDENTIFIED BY 'cas'; GRANT ALL ON cas.* TO 'cas'@'127.0.0.1';"
    cat stubs/oracle.sql src/App_Data/schema.sql | sql cas || { sql -e 'DROP DATABASE cas'; exit 1; }
fi

fastcgi-mono-server4 /applications=/:"$root/src" /socket=tcp:127.0.0.1:9000 & pids+=($!)
nginx -p "$run/nginx/" -c "$root/conf/nginx.conf" -e stderr & pids+=($!)
until curl -sf -o /dev/null http://127.0.0.1:8080/SignIn.ashx; do kill -0 "${pids[@]}"; sleep 1; done
echo "Serving http://127.0.0.1:8080/PAssessment/PAssessmentAjax.aspx (sign in first at http://127.0.0.1:8080/SignIn.ashx)"
wait -n
