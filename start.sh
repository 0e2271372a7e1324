#!/usr/bin/env bash
# Builds the guestbook and serves it on http://127.0.0.1:${PORT:-8080}/ until stopped.
# Usage: ./start.sh [site folder]   (default: src/; a copy of src/ may be given instead)
set -euo pipefail
root=$(cd "$(dirname "$0")" && pwd)
site=$(cd "${1:-$root/src}" && pwd)
port=${PORT:-8080}
dotnet build "$root/src/GuestBook.vbproj" -nologo -v q -p:OutputPath="$site/bin/"
[ -f "$site/Data/GuestBook.db" ] || sqlite3 "$site/Data/GuestBook.db" < "$site/Data/GuestBook.sql"

run=$(mktemp -d)
pids=()
trap 'kill "${pids[@]}" 2>/dev/null; wait; rm -rf "$run"' EXIT
trap 'exit 0' INT TERM
cat > "$run/nginx.conf" <<CONF
daemon off;
master_process off;
pid $run/nginx.pid;
error_log stderr;
events {}
http {
  access_log off;
  server {
    listen 127.0.0.1:$port;
    root $site;
    index Default.aspx;
    charset utf-8;
    location / {
      fastcgi_pass unix:$run/fastcgi.sock;
      include /etc/nginx/fastcgi_params;
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
      fastcgi_param PATH_INFO "";
    }
  }
}
CONF
MONO_IOMAP=all fastcgi-mono-server4 /applications=/:"$site" /socket=unix:"$run/fastcgi.sock" &
pids+=($!)
nginx -c "$run/nginx.conf" -p "$run" &
pids+=($!)
echo "Serving $site on http://127.0.0.1:$port/"
wait -n
