# Sourced by test.sh and start.sh: installs what is missing, starts MariaDB with the schema,
# and builds everything.
set -euo pipefail
cd "$(dirname "${BASH_SOURCE[0]}")/.."

need=()
for pkg in mono-complete xvfb xauth mariadb-server curl fonts-dejavu-core poppler-utils; do
    dpkg -s "$pkg" >/dev/null 2>&1 || need+=("$pkg")
done
if [ ${#need[@]} -gt 0 ]; then
    apt-get update -qq
    DEBIAN_FRONTEND=noninteractive apt-get install -y -qq "${need[@]}" >/dev/null
fi

# MariaDB in a data folder of the project's, on 127.0.0.1 with a port and socket of its own; the
# program's settings (src/app.config) point at it. Table names are not case-sensitive, as the
# program writes the same table in several cases.
db_dir="$PWD/.mariadb"
db_socket="$db_dir/mariadb.sock"
db_pid_file="$db_dir/mariadbd.pid"
central_dir="$PWD/.central"
central_pid_file="$central_dir/central.pid"
# The central's pid, if that process is still the central's stand-in.
central_pid() {
    [ -f "$central_pid_file" ] && grep -qa Central.exe "/proc/$(cat "$central_pid_file")/cmdline" 2>/dev/null &&
        cat "$central_pid_file"
}
stop_services() {
    pid="$(central_pid)" && kill "$pid" 2>/dev/null || true
    rm -f "$central_pid_file"
    [ -f "$db_pid_file" ] && kill "$(cat "$db_pid_file")" 2>/dev/null || true
}
trap stop_services EXIT
fresh_db="${FRESH_DB:-0}"
if [ ! -d "$db_dir/data" ]; then
    mkdir -p "$db_dir"
    mariadb-install-db --datadir="$db_dir/data" --user=root --auth-root-authentication-method=socket >/dev/null
    fresh_db=1
fi
if ! { [ -f "$db_pid_file" ] && kill -0 "$(cat "$db_pid_file")" 2>/dev/null; }; then
    mariadbd --datadir="$db_dir/data" --socket="$db_socket" --port=3406 --bind-address=127.0.0.1 \
        --user=root --lower-case-table-names=1 --pid-file="$db_pid_file" >"$db_dir/mariadbd.log" 2>&1 &
    for _ in $(seq 60); do
        mariadb --socket="$db_socket" -e 'select 1' >/dev/null 2>&1 && break
        sleep 0.5
    done
fi
if [ "$fresh_db" = 1 ] || ! mariadb --socket="$db_socket" -e 'use inovar' 2>/dev/null; then
    mariadb --socket="$db_socket" -e "drop database if exists inovar; create database inovar;
        create user if not exists 'inovar'@'127.0.0.1' identified by 'inovar';
        grant all on inovar.* to 'inovar'@'127.0.0.1';"
    mariadb --socket="$db_socket" inovar < src/db/schema.sql
fi

dotnet build CentralMatriculas.sln -c Release -nologo -v q

# The municipal central's stand-in (stubs/Central) on 127.0.0.1:5080, its settings in
# stubs/Central/central.json, its state in .central/ (emptied for the test command); the program's
# settings (src/app.config: CentralUrl, CentralApiKey) point at it.
mkdir -p "$central_dir"
if pid="$(central_pid)"; then
    kill "$pid" 2>/dev/null || true
    sleep 0.5
fi
rm -f "$central_pid_file"
[ "$fresh_db" = 1 ] && rm -f "$central_dir/central-data.json" "$central_dir/central-data.json.tmp"
mono stubs/Central/bin/Release/net48/Central.exe stubs/Central/central.json "$central_dir" >"$central_dir/central.log" 2>&1 &
echo $! >"$central_pid_file"
central_up=0
for _ in $(seq 30); do
    if curl -sf -H 'apikey: chave-central-local' http://127.0.0.1:5080/api/configuracao >/dev/null 2>&1; then
        central_up=1
        break
    fi
    sleep 0.5
done
if [ "$central_up" != 1 ]; then
    echo "The central's stand-in did not answer on 127.0.0.1:5080; see $central_dir/central.log" >&2
    cat "$central_dir/central.log" >&2
    exit 1
fi
