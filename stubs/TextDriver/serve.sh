#!/bin/bash
# Stand-in for the Microsoft Text Driver (ODBC text-file source) for BeldaVia.
# It hands the work to Debian's unixODBC, psqlODBC (odbc-postgresql) and PostgreSQL:
# registers an ODBC driver named "Microsoft Text Driver (*.txt; *.csv)" whose library is
# psqlODBC, loads each *.TXT/*.CSV file of FOLDER (comma-separated, header row) into a fresh
# local database as the table the text driver shows (MarriageData.TXT -> marriagedata.txt,
# every column text, named as in the header), and prints the PGHOST/PGDATABASE/PGUSER
# settings with which psqlODBC finds it. Dbq and Extensions of the connection string are ignored.
# Usage (as root): eval "$(stubs/TextDriver/serve.sh FOLDER)"
set -euo pipefail

FOLDER=${1:?usage: serve.sh FOLDER}
DRIVER='Microsoft Text Driver (*.txt; *.csv)'
DB=textsource
ROLE=$(id -un)
SOCKDIR=/var/run/postgresql

if ! odbcinst -q -d -n "$DRIVER" >/dev/null 2>&1; then
    LIB=$(dpkg -L odbc-postgresql | grep '/psqlodbcw\.so$' | head -n 1)
    printf '[%s]\nDescription=Stand-in: psqlODBC over PostgreSQL\nDriver=%s\n' "$DRIVER" "$LIB" \
        | odbcinst -i -d -r >/dev/null
fi

pg_lsclusters -h | while read -r VER NAME _ STATUS _; do
    [ "$STATUS" = online ] || pg_ctlcluster "$VER" "$NAME" start >&2
done

runuser -u postgres -- psql -h "$SOCKDIR" -U postgres -d postgres -q -v ON_ERROR_STOP=1 -v role="$ROLE" -v db="$DB" >/dev/null <<'SQL'
SET client_min_messages = warning;
SELECT format('CREATE ROLE %I LOGIN SUPERUSER', :'role') WHERE NOT EXISTS (SELECT 1 FROM pg_roles WHERE rolname = :'role') \gexec
DROP DATABASE IF EXISTS :"db" WITH (FORCE);
CREATE DATABASE :"db" OWNER :"role";
SQL

ident() { printf '"%s"' "${1//\"/\"\"}"; }

shopt -s nullglob nocaseglob
for FILE in "$FOLDER"/*.txt "$FOLDER"/*.csv; do
    BASE=$(basename "$FILE")
    SCHEMA=$(ident "${BASE%.*}"); SCHEMA=${SCHEMA,,}
    TABLE=$(ident "${BASE##*.}"); TABLE=${TABLE,,}
    IFS= read -r HEADER < "$FILE" || true
    HEADER=${HEADER#$'\xEF\xBB\xBF'}; HEADER=${HEADER%$'\r'}
    COLS=(); COL=; QUOTED=0; I=0
    while [ $I -lt ${#HEADER} ]; do
        CH=${HEADER:$I:1}
        if [ $QUOTED = 1 ]; then
            if [ "$CH" = '"' ]; then
                if [ "${HEADER:$((I + 1)):1}" = '"' ]; then COL+='"'; I=$((I + 1)); else QUOTED=0; fi
            else COL+=$CH; fi
        elif [ "$CH" = '"' ]; then QUOTED=1
        elif [ "$CH" = , ]; then COLS+=("$COL"); COL=
        else COL+=$CH; fi
        I=$((I + 1))
    done
    COLS+=("$COL")
    DEFS=; NAMES=
    for N in "${!COLS[@]}"; do
        C=${COLS[$N]}; [ -n "$C" ] || C=F$((N + 1))
        DEFS+="${DEFS:+, }$(ident "$C") text"; NAMES+="${NAMES:+, }$(ident "$C")"
    done
    FILESQL="'${FILE//\'/\'\'}'"
    psql -h "$SOCKDIR" -U "$ROLE" -d "$DB" -q -v ON_ERROR_STOP=1 >/dev/null <<SQL
CREATE SCHEMA IF NOT EXISTS $SCHEMA;
CREATE TABLE $SCHEMA.$TABLE ($DEFS);
\copy $SCHEMA.$TABLE FROM $FILESQL WITH (FORMAT csv, HEADER true, FORCE_NOT_NULL ($NAMES))
SQL
done

echo "export PGHOST=$SOCKDIR"
echo "export PGDATABASE=$DB"
echo "export PGUSER=$ROLE"
