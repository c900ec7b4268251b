#!/bin/sh
# Starts belrilix6export under Mono: explorer.exe stand-in on PATH, backslash paths mapped,
# and the Windows zone id "GTB Standard Time" (the program's Romanian time) found as
# Europe/Bucharest through TZDIR.
here=$(cd "$(dirname "$0")" && pwd)
tz="${TMPDIR:-/tmp}/belrilix6export-tz"
if [ ! -e "$tz/GTB Standard Time" ]; then
  mkdir -p "$tz" && ln -sf /usr/share/zoneinfo/* "$tz/" && ln -sf /usr/share/zoneinfo/Europe/Bucharest "$tz/GTB Standard Time"
fi
export PATH="$here:$PATH" TZDIR="$tz" MONO_IOMAP=all
exec mono "${BELRILIX6EXPORT_EXE:-$here/../src/bin/Debug/belrilix6export.exe}" "$@"
