#!/bin/sh
# Starts the local map services on 127.0.0.1:8480 (python3 http.server with CGI): MapServer WMS,
# MapCache WMTS/TMS and the elevation-profile stand-in. Serves a copy under /tmp/ogc-services so
# that CGI, run as nobody when root, can read it; the tile cache is cleared on every start.
HERE="$(cd "$(dirname "$0")" && pwd)"
RUN=/tmp/ogc-services
PORT=8480
[ -f "$RUN/server.pid" ] && "$HERE/stop.sh"
rm -rf "$RUN/www" "$RUN/cache" "$RUN/locks"
mkdir -p "$RUN/www" "$RUN/cache" "$RUN/locks"
cp -R "$HERE/cgi-bin" "$HERE/config" "$RUN/www/"
chmod 755 "$RUN" && chmod -R a+rX "$RUN/www" && chmod 777 "$RUN/cache" "$RUN/locks"
cd "$RUN/www" || exit 1
nohup python3 -m http.server --cgi --bind 127.0.0.1 "$PORT" > "$RUN/server.log" 2>&1 &
echo $! > "$RUN/server.pid"
python3 - "http://127.0.0.1:$PORT/cgi-bin/" <<'PY' || { echo "local map services did not answer; see $RUN/server.log" >&2; exit 1; }
import sys, time, urllib.request
checks = {"wms?SERVICE=WMS&REQUEST=GetCapabilities&VERSION=1.3.0": b"<WMS_Capabilities",
          "mapcache/wmts?SERVICE=WMTS&REQUEST=GetCapabilities": b"<Capabilities",
          "profile?coors=530000,4730000&srs=25830": b"elevationProfile"}
deadline = time.time() + 30
for path, marker in checks.items():
    while True:
        try:
            if marker in urllib.request.urlopen(sys.argv[1] + path, timeout=10).read():
                break
        except OSError:
            pass
        if time.time() > deadline:
            sys.exit("no answer from " + path)
        time.sleep(0.3)
PY
echo "local map services on http://127.0.0.1:$PORT/cgi-bin/ (pid $(cat "$RUN/server.pid"))"
