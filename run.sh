#!/bin/bash
# Builds the site, makes src/voting.mdb if missing and serves src/ on 127.0.0.1:$PORT (8080 by default)
# with fastcgi-mono-server4 behind nginx. "./run.sh test" starts it, runs the tests and stops it.
set -e
cd "$(dirname "$0")"
export PORT=${PORT:-8080}
dotnet build -nologo -v q src/App.vbproj
[ -f src/voting.mdb ] || sqlite3 src/voting.mdb < src/voting.sql
tmp=$(mktemp -d)
trap 'kill $(jobs -p) 2>/dev/null; wait; rm -r "$tmp"' EXIT
echo "pid $tmp/nginx.pid; events {} http { access_log off; server { listen 127.0.0.1:$PORT; root src;
  location / { include /etc/nginx/fastcgi.conf; fastcgi_pass 127.0.0.1:$((PORT + 1)); } } }" > "$tmp/nginx.conf"
PATH="$PWD/stubs:$PATH" fastcgi-mono-server4 /applications=/:"$PWD/src/" /socket=tcp:127.0.0.1:$((PORT + 1)) &
nginx -p "$PWD" -c "$tmp/nginx.conf" -g 'daemon off;' &
if [ "$1" = test ]; then
  for i in $(seq 60); do curl -sf "http://127.0.0.1:$PORT/users_vote.aspx" >/dev/null && break; sleep 1; done
  dotnet test -nologo tests
else
  wait
fi
