#!/bin/sh
# Builds the site and starts it in the background (fastcgi-mono-server4 behind nginx) on
# http://127.0.0.1:8080/; run again, it first stops what it started before.
cd "$(dirname "$0")" || exit 1
mkdir -p run
for pid in $(cat run/*.pid 2>/dev/null); do
    kill $pid 2>/dev/null && while kill -0 $pid 2>/dev/null; do sleep 1; done
done
dotnet build src -nologo -v q || exit 1
PATH="$PWD/stubs:$PATH" nohup fastcgi-mono-server4 --applications=/:"$PWD/src" --socket=tcp:127.0.0.1:9000 > run/mono.log 2>&1 &
echo $! > run/mono.pid
nginx -p "$PWD/" -c nginx.conf -e run/nginx-error.log || exit 1
for i in $(seq 120); do
    curl -sf -o /dev/null "http://127.0.0.1:8080/Account/Register" && echo "http://127.0.0.1:8080/" && exit 0
    sleep 1
done
echo "the site did not answer; see run/mono.log" >&2
exit 1
