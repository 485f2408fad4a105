#!/usr/bin/env bash
# Makes the SD370 stand-ins of the site in DIR (see make-site.sh): for each company of the working database
# with a DAZ server and database (ACSkiCompany.DAZServer, DAZDatabase), DIR/SD370/<server>_<database>.db from
# stubs/SD370/SD370.sql when it is missing. Each further argument named *.sd370.sql is an SQL file run on them.
set -euo pipefail
root=$(cd "$(dirname "$0")/.." && pwd)
dir=$1; shift
sqlite3 "$dir/G/DB/GSDControl.MDB" "SELECT DAZServer || '_' || DAZDatabase FROM ACSkiCompany WHERE DAZServer <> '' AND DAZDatabase <> ''" |
while read -r name; do
    [ -e "$dir/SD370/$name.db" ] || sqlite3 "$dir/SD370/$name.db" < "$root/stubs/SD370/SD370.sql"
    for seed in "$@"; do
        [[ $seed != *.sd370.sql ]] || sqlite3 "$dir/SD370/$name.db" < "$seed"
    done
done
