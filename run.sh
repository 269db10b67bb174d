#!/usr/bin/env bash
# The TPR chart page: install, build and serve it, or test it.
#   bash run.sh start   builds, prepares the site in out/site and its database, and serves it on 127.0.0.1:$PORT
#   bash run.sh test    installs what the machine lacks, builds, and runs the tests
# Settings: PORT (default 8080) for nginx, FASTCGI_PORT (default PORT + 1) for fastcgi-mono-server4.
set -euo pipefail
cd "$(dirname "$0")"
root=$PWD
site=$root/out/site
PORT=${PORT:-8080}
FASTCGI_PORT=${FASTCGI_PORT:-$((PORT + 1))}
export MONO_IOMAP=all

install() {
  local missing=()
  command -v mono >/dev/null || missing+=(mono-complete)
  command -v fastcgi-mono-server4 >/dev/null || missing+=(mono-fastcgi-server4)
  command -v nginx >/dev/null || missing+=(nginx-light)
  command -v sqlite3 >/dev/null || missing+=(sqlite3)
  if [ ${#missing[@]} -gt 0 ]; then
    local sudo=; [ "$(id -u)" -eq 0 ] || sudo=sudo
    $sudo apt-get update -q && $sudo env DEBIAN_FRONTEND=noninteractive apt-get install -y -q "${missing[@]}"
  fi
  [ -d node_modules ] || npm ci --no-audit --no-fund
}

# The precompiled site: the site's files, App.dll, the view's libraries and the database.
build_site() {
  dotnet build src/App.vbproj -c Release -nologo -v q -clp:ErrorsOnly
  mkdir -p "$site/bin" "$site/Scripts" "$site/jqueryui/css/cupertino" "$site/CSS"
  cp -r src/Site/. "$site/"
  cp src/bin/Release/net48/App.dll "$site/bin/"
  cp node_modules/jquery/dist/jquery.min.js node_modules/jquery-ui-dist/jquery-ui.min.js \
     node_modules/jquery-datetimepicker/build/jquery.datetimepicker.full.min.js \
     node_modules/fusioncharts/fusioncharts.js node_modules/fusioncharts/fusioncharts.charts.js "$site/Scripts/"
  cp -r node_modules/jquery-ui-themes/themes/cupertino/images "$site/jqueryui/css/cupertino/"
  cp node_modules/jquery-ui-themes/themes/cupertino/jquery-ui.min.css "$site/jqueryui/css/cupertino/jquery-ui-1.10.0.custom.css"
  cp node_modules/jquery-datetimepicker/build/jquery.datetimepicker.min.css "$site/CSS/jquery.datetimepicker.css"
  if [ ! -f "$site/App_Data/tpr.db" ]; then
    cat src/Site/App_Data/schema.sql src/Site/App_Data/example.sql | sqlite3 "$site/App_Data/tpr.db"
  fi
}

serve() {
  mkdir -p out/nginx
  sed -e "s|@PORT@|$PORT|; s|@FASTCGI_PORT@|$FASTCGI_PORT|; s|@ROOT@|$root/out|" src/nginx.conf > out/nginx/nginx.conf
  fastcgi-mono-server4 /applications=/:"$site" /socket=tcp:127.0.0.1:"$FASTCGI_PORT" /logfile="$root/out/fastcgi.log" &
  trap 'kill $! 2>/dev/null' EXIT
  echo "TPR chart: http://127.0.0.1:$PORT/EMR/TPRChart.aspx?CallFrom=PR&IpNo=IP2002&PT_NO=P1001&AdmitDate=10/12/2026"
  nginx -p "$root/out/nginx" -c "$root/out/nginx/nginx.conf"
}

case "${1:-}" in
  start) install; build_site; serve ;;
  test)
    install; build_site
    log=$root/out/test.trx
    set +e
    dotnet test tests/App.Tests.vbproj -c Release -nologo --logger "trx;LogFileName=$log"; status=$?
    set -e
    passed=$(grep -o 'passed="[0-9]*"' "$log" | head -1 | tr -dc 0-9)
    failed=$(grep -o 'failed="[0-9]*"' "$log" | head -1 | tr -dc 0-9)
    echo "${passed:-0} passed, ${failed:-0} failed"
    exit $status ;;
  *) echo "usage: bash run.sh start|test" >&2; exit 2 ;;
esac
