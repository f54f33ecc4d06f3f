#!/bin/bash
# Builds the site and serves it on loopback: nginx (basic auth) in front of fastcgi-mono-server4.
# Env: PORT (8080), FASTCGI_PORT (9000), RUN_DIR (.run), SKIP_BUILD=1 skips the build,
# APP_DATABASE overrides the database file of Web.config.
set -e
ROOT="$(cd "$(dirname "$0")" && pwd)"
PORT="${PORT:-8080}"
FASTCGI_PORT="${FASTCGI_PORT:-9000}"
RUN_DIR="${RUN_DIR:-$ROOT/.run}"
mkdir -p "$RUN_DIR/tmp"
RUN_DIR="$(cd "$RUN_DIR" && pwd)"

if [ "$SKIP_BUILD" != 1 ]; then
    dotnet build "$ROOT/src/App.vbproj" -nologo -v q
fi

# Client libraries from the npm registry, copied under src/JsLibs (not committed).
if [ ! -f "$ROOT/src/JsLibs/jquery/jquery.min.js" ] || [ ! -d "$ROOT/src/JsLibs/bootstrap/css" ] || [ ! -f "$ROOT/src/JsLibs/knob/jquery.knob.js" ] \
    || [ ! -d "$ROOT/src/JsLibs/jquery-ui/images" ]; then
    (cd "$ROOT" && npm install --no-audit --no-fund)
    mkdir -p "$ROOT/src/JsLibs/jquery" "$ROOT/src/JsLibs/bootstrap" "$ROOT/src/JsLibs/jquery-ui/images" "$ROOT/src/JsLibs/jquery-mask"
    cp "$ROOT/node_modules/jquery/dist/jquery.min.js" "$ROOT/src/JsLibs/jquery/"
    cp "$ROOT/node_modules/jquery-ui/dist/jquery-ui.min.js" "$ROOT/node_modules/jquery-ui/dist/themes/base/jquery-ui.min.css" "$ROOT/src/JsLibs/jquery-ui/"
    cp "$ROOT/node_modules/jquery-ui/dist/themes/base/images/"* "$ROOT/src/JsLibs/jquery-ui/images/"
    cp "$ROOT/node_modules/jquery-mask-plugin/dist/jquery.mask.min.js" "$ROOT/src/JsLibs/jquery-mask/"
    cp "$ROOT/node_modules/jquery-knob/dist/jquery.knob.min.js" "$ROOT/src/JsLibs/knob/jquery.knob.js"
    cp -r "$ROOT/node_modules/bootstrap/dist/css" "$ROOT/node_modules/bootstrap/dist/js" \
        "$ROOT/node_modules/bootstrap/dist/fonts" "$ROOT/src/JsLibs/bootstrap/"
fi

sed -e "s|@RUN@|$RUN_DIR|g" -e "s|@SRC@|$ROOT/src|g" -e "s|@REPO@|$ROOT|g" \
    -e "s|@PORT@|$PORT|g" -e "s|@FASTCGI_PORT@|$FASTCGI_PORT|g" \
    "$ROOT/conf/nginx.conf" > "$RUN_DIR/nginx.conf"

MONO_IOMAP=all fastcgi-mono-server4 "/applications=/:$ROOT/src" "/socket=tcp:127.0.0.1:$FASTCGI_PORT" \
    > "$RUN_DIR/fastcgi.log" 2>&1 &
FASTCGI_PID=$!
nginx -p "$RUN_DIR" -e "$RUN_DIR/error.log" -c "$RUN_DIR/nginx.conf" -g 'daemon off;' &
NGINX_PID=$!

# The directory the lookup page searches (stubs/ldap): Debian's slapd on LDAP_PORT, when it is
# installed and nothing answers there yet.
LDAP_PID=
if command -v slapd >/dev/null && ! (exec 3<>"/dev/tcp/127.0.0.1/${LDAP_PORT:-3890}") 2>/dev/null; then
    LDAP_PID=$(bash "$ROOT/stubs/ldap/slapd.sh" "$RUN_DIR/ldap" 2>>"$RUN_DIR/ldap.log" | tail -1) || true
fi

stop() {
    trap - EXIT INT TERM
    kill "$NGINX_PID" "$FASTCGI_PID" $LDAP_PID 2>/dev/null || true
    wait 2>/dev/null || true
}
trap stop EXIT
trap 'stop; exit 0' INT TERM

echo "http://127.0.0.1:$PORT/WFInicioform.aspx  (logs in $RUN_DIR)"
# Stop both as soon as one of them ends.
wait -n
