#!/usr/bin/env bash
# Stand-in for the maker's update server, which can't be had here. It serves the newest version of
# the program, as plain text, at http://127.0.0.1:PORT/version.txt, where the VersionCheckUrl
# setting in the program's App.config points (port 8731).
# Usage: bash stubs/update-server.sh [VERSION] [PORT]     (defaults: 1.0.0.0, the program's own, and 8731)
set -eu
dir=$(mktemp -d)
echo "${1:-1.0.0.0}" > "$dir/version.txt"
exec python3 -m http.server "${2:-8731}" --bind 127.0.0.1 --directory "$dir"
