#!/usr/bin/env bash
# Builds Mboard and serves src/ on http://127.0.0.1:$PORT/ (8080 unless set):
# mono-fastcgi-server4 behind nginx-light. "./run.sh test" runs the tests, then stops.
set -e
cd "$(dirname "$0")"
PORT=${PORT:-8080}
FCGI_PORT=$((PORT + 1))
dotnet build src -nologo -v q
[ -f "src/db/#message.mdb" ] || sqlite3 "src/db/#message.mdb" < src/db/word.sql
tmp=$(mktemp -d)
cat > "$tmp/nginx.conf" <<EOF
pid $tmp/nginx.pid;
error_log $tmp/error.log;
events {}
http {
  access_log $tmp/access.log;
  include /etc/nginx/mime.types;
  server {
    listen 127.0.0.1:$PORT;
    root $PWD/src;
    location / {
      include /etc/nginx/fastcgi_params;
      fastcgi_param PATH_INFO "";
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
      fastcgi_pass 127.0.0.1:$FCGI_PORT;
    }
  }
}
EOF
fastcgi-mono-server4 /applications=/:"$PWD/src" /socket=tcp:127.0.0.1:$FCGI_PORT > "$tmp/fastcgi.log" 2>&1 &
fcgi=$!
nginx -c "$tmp/nginx.conf"
trap 'kill $fcgi; kill $(cat "$tmp/nginx.pid")' EXIT
for i in $(seq 60); do curl -s -o /dev/null "http://127.0.0.1:$PORT/write.aspx" && break; sleep 1; done
echo "Mboard: http://127.0.0.1:$PORT/write.aspx (logs in $tmp)"
if [ "$1" = test ]; then
  MBOARD_URL="http://127.0.0.1:$PORT/" dotnet test tests
else
  wait $fcgi
fi
