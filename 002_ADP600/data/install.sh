#!/bin/bash
# Makes the instrument storage that 002 (ADP600) expects: the folders under <root>/ADP600 and
# the SQLite database files in <root>/ADP600/Databases, built from the .sql files beside this
# script with the sqlite3 command (Debian package sqlite3).
# A database file that already exists (in any letter case) is left as it is, so an
# instrument's own data is never overwritten. Usage: install.sh [root]   (default /SDMemory)
set -euo pipefail

root="${1:-/SDMemory}"
here="$(cd "$(dirname "$0")" && pwd)"
base="$root/ADP600"
db="$base/Databases"

mkdir -p "$db" "$base/Cache" "$base/Temp" "$base/Pictures/Screensavers" \
	"$base/User/Backups" "$base/User/Exported" "$base/User/Logs" "$base/User/PDFs" \
	"$base/User/Pictures" "$base/User/Scales" "$base/User/TCs" \
	"$base/User Guides" "$base/User Software"

# The screensaver's built-in pictures (*.jpg, the 480x800 screen): a blank placeholder while there is none.
[ -n "$(find "$base/Pictures/Screensavers" -maxdepth 1 -name '*.jpg' -print -quit)" ] ||
	cp "$here/screensaver.jpg" "$base/Pictures/Screensavers/"

# exists NAME: true when a file of that name, in any letter case, is in the Databases folder
exists() {
	[ -n "$(find "$db" -maxdepth 1 -iname "$1" -print -quit)" ]
}

# .sql file, database file name as the code spells it, second spelling the code also uses
while read -r sql name alias; do
	if ! exists "$name"; then
		tmp="$db/.$name.new"
		rm -f "$tmp"
		sqlite3 -bail "$tmp" < "$here/$sql"
		mv "$tmp" "$db/$name"
		echo "created $db/$name"
	fi
	# SQL.DB_Open checks File.Exists, which is case-sensitive under Mono: the second
	# spelling is a link to the same file.
	if [ -n "$alias" ] && ! [ -e "$db/$alias" ] && [ -e "$db/$name" ]; then
		ln -s "$name" "$db/$alias"
	fi
done <<'EOF'
config.sql CONFIG.SDF config.sdf
instrument.sql instrument.sdf
sensor.sql sensor.sdf
results.sql results.sdf
syslog.sql syslog.sdf
libraryscales.sql libraryscales.sdf libraryscales.SDF
language.sql language.SDF language.sdf
EOF
