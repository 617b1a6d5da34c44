#!/bin/sh
# Serves the web UI at http://127.0.0.1:$PORT/LanraLor/ : nginx in front of fastcgi-mono-server4
# (Debian packages nginx-light and mono-fastcgi-server4). Build first:
#   dotnet build 003_lanralor/src/App.vbproj   (the DLLs land in 003_lanralor/src/bin/)
# Stop with Ctrl-C or SIGTERM. PORT (default 8080) and FCGI (default 9000) may be set.
set -e
HERE=$(cd "$(dirname "$0")" && pwd)
PORT=${PORT:-8080}
FCGI=${FCGI:-9000}
RUN=${RUN:-$(mktemp -d)}
mkdir -p "$RUN"
# nginx maps /LanraLor/x to $ROOT/LanraLor/x, so $ROOT holds one link named LanraLor to src/.
mkdir -p "$RUN/root"
ln -sfn "$HERE/src" "$RUN/root/LanraLor"
sed -e "s#@RUN@#$RUN#g; s#@ROOT@#$RUN/root#g; s#@PORT@#$PORT#g; s#@FCGI@#$FCGI#g" "$HERE/nginx.conf.in" > "$RUN/nginx.conf"
export MONO_IOMAP=all
fastcgi-mono-server4 /applications=/LanraLor:"$HERE/src" /socket=tcp:127.0.0.1:$FCGI \
    /logfile="$RUN/fastcgi.log" /loglevels=Standard > "$RUN/fastcgi.out" 2>&1 &
FPID=$!
nginx -p "$RUN" -c "$RUN/nginx.conf" &
NPID=$!
trap 'kill $NPID $FPID 2>/dev/null' INT TERM EXIT
echo "serving http://127.0.0.1:$PORT/LanraLor/ (logs in $RUN)"
wait $NPID
