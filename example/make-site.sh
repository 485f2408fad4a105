#!/usr/bin/env bash
# Makes a site folder for GSDControl: DIR/G (GPath: ini and the working database), DIR/G7 (G7Path: the cash
# desk's data G7.db, the model database and the messages) and DIR/SD370 (the SD370 stand-in databases).
# Each further argument is an SQL file run on G7.db, with the working database attached as "local"; those
# named *.sd370.sql fill the SD370 stand-ins instead, which make-sd370.sh makes at the end. The settings
# pointing at the site:
#   GSD_GPATH=DIR/G GSD_G7PATH=DIR/G7 GSD_SD370PATH=DIR/SD370 GSD_COMPANY=<current company>
set -euo pipefail
root=$(cd "$(dirname "$0")/.." && pwd)
dir=$1; shift
mkdir -p "$dir/G/ini" "$dir/G/DB" "$dir/G7/MODELDB" "$dir/SD370"
cp "$root/src/ini/GSDControl.ini" "$dir/G/ini/"
sqlite3 "$dir/G7/MODELDB/GSDControl.mdb" < "$root/src/DB/GSDControl.sql"
cp "$dir/G7/MODELDB/GSDControl.mdb" "$dir/G/DB/GSDControl.MDB"
sqlite3 "$dir/G7/Messages.db" < "$root/src/DB/Messages.sql"
sqlite3 "$dir/G7/G7.db" < "$root/stubs/G7/G7.sql"
for seed in "$@"; do
    [[ $seed == *.sd370.sql ]] || sqlite3 -cmd "ATTACH '$dir/G/DB/GSDControl.MDB' AS local" "$dir/G7/G7.db" < "$seed"
done
"$root/example/make-sd370.sh" "$dir" "$@"
