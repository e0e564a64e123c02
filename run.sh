#!/usr/bin/env bash
# Builds everything and starts the SQL Server stand-in, fastcgi-mono-server4 and nginx on 127.0.0.1, then
#   bash run.sh start   serves the example page until Ctrl-C;
#   bash run.sh test    runs the tests against it.
# All three are stopped when it ends.
set -e
cd "$(dirname "$0")"
top=$PWD
run=$top/run
for project in stubs/SqlServerStandIn example tests; do dotnet build -nologo -v q "$project"; done
rm -rf "$run" && mkdir -p "$run"
trap 'kill $(jobs -p) 2>/dev/null; wait' EXIT
mono stubs/SqlServerStandIn/bin/Debug/net48/SqlServerStandIn.exe 14330 "$run/data.db" src/DAT/actPayDtlTrl.sql >"$run/sql.log" 2>&1 &
fastcgi-mono-server4 --applications=/:"$top/web" --socket=tcp:127.0.0.1:9000 >"$run/fastcgi.log" 2>&1 &
cat >"$run/nginx.conf" <<CONF
daemon off; pid $run/nginx.pid; error_log $run/nginx.log;
events {}
http { access_log off; server { listen 127.0.0.1:8080; location / { root $top/web; fastcgi_pass 127.0.0.1:9000;
  include /etc/nginx/fastcgi_params; fastcgi_param PATH_INFO ""; fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name; } } }
CONF
nginx -c "$run/nginx.conf" &
url=http://127.0.0.1:8080/Default.aspx
for _ in $(seq 120); do curl -sf -o /dev/null "$url" && break; sleep 1; done
if [ "$1" = test ]; then
  mono "${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" \
    tests/bin/Debug/net48/UCActPayDtlTrl.Tests.dll | tee "$run/tests.log"
  status=${PIPESTATUS[0]}
  sed -n 's/.*Total: \([0-9]*\), Errors: [0-9]*, Failed: \([0-9]*\),.*/\1 \2/p' "$run/tests.log" |
    { read -r total failed; echo "$((total - failed)) passed, $failed failed"; }
  exit "$status"
else
  echo "Serving $url (Ctrl-C stops)"
  wait
fi
