#!/bin/sh
# Serves the report web site (046's src/ folder, built) on 127.0.0.1:PORT (default 8046):
# nginx hands each request by FastCGI to fastcgi-mono-server4 (Debian: nginx-light,
# mono-fastcgi-server4). Cedar5.INI is looked for in $CEDAR5_SYSTEM_FOLDER, else in src/ and
# the folders above it.   Start: serve.sh [PORT]   Stop: serve.sh stop [PORT]
here=$(cd "$(dirname "$0")" && pwd)
if [ "$1" = stop ]; then
    run=${TMPDIR:-/tmp}/rws-${2:-8046}
    kill "$(cat "$run/nginx.pid")" "$(cat "$run/fcgi.pid")" 2>/dev/null
    exit 0
fi
port=${1:-8046}
run=${TMPDIR:-/tmp}/rws-$port
app=$(cd "$here/../src" && pwd)
mkdir -p "$run"
rm -f "$run/fcgi.sock"
sed -e "s|@PORT@|$port|g" -e "s|@RUN@|$run|g" -e "s|@APP@|$app|g" "$here/nginx.conf" > "$run/nginx.conf"
fastcgi-mono-server4 /applications=/:"$app" /socket=unix:"$run/fcgi.sock" > "$run/fcgi.log" 2>&1 &
echo $! > "$run/fcgi.pid"
while [ ! -S "$run/fcgi.sock" ]; do
    kill -0 "$(cat "$run/fcgi.pid")" 2>/dev/null || { cat "$run/fcgi.log"; exit 1; }
    sleep 0.2
done
chmod 666 "$run/fcgi.sock"
nginx -c "$run/nginx.conf" -p "$run" || exit 1
echo "Serving http://127.0.0.1:$port/ (log: $run)"
