#!/usr/bin/env bash
# Builds the site and serves it at http://127.0.0.1:8080/ until stopped. With a command after it,
# runs that command once the site answers, then stops both servers and exits with its status.
set -eu
cd "$(dirname "$0")"
dotnet build src/App.vbproj
run=$(mktemp -d)
page=http://127.0.0.1:8080/error/licensekeymismatch.aspx
fastcgi-mono-server4 --applications=/:"$PWD/src" --socket=tcp:127.0.0.1:9000 &
mono=$!
nginx -p "$run" -c "$PWD/stubs/nginx.conf" &
web=$!
trap 'kill $web $mono 2>/dev/null; wait; rm -rf "$run"' EXIT
until curl -sf -o /dev/null $page; do
    kill -0 $mono $web || exit 1
    sleep 1
done
echo "Serving $page"
if [ $# -gt 0 ]; then "$@"; else wait; fi
