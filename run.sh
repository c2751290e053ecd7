#!/usr/bin/env bash
# ./run.sh start: builds the site and serves it on http://127.0.0.1:$PORT/ until stopped.
# ./run.sh test:  the same, then runs the tests in tests/ against it and stops what it started.
# PORT (default 8080) and FASTCGI_PORT (default 9000) change the ports.
set -euo pipefail
cd "$(dirname "$0")"
ROOT=$PWD
RUN=$ROOT/.run
PORT=${PORT:-8080}
FASTCGI_PORT=${FASTCGI_PORT:-9000}
PAGES="Hospital MedicUnit PCP NotFoundReason RequestReason SignatureRelationship ProposedSender VerifiedSigners"

missing=()
command -v mono >/dev/null || missing+=(mono-complete)
command -v fastcgi-mono-server4 >/dev/null || missing+=(mono-fastcgi-server4)
[ -x /usr/sbin/nginx ] || missing+=(nginx-light)
command -v pg_ctlcluster >/dev/null || missing+=(postgresql)
if [ ${#missing[@]} -gt 0 ]; then
  apt-get update -qq
  DEBIAN_FRONTEND=noninteractive apt-get install -y -qq "${missing[@]}" >/dev/null
fi

pids=()
started_pg=""
cluster=$(pg_lsclusters -h | awk 'NR==1 {print $1" "$2}')
stop() {
  for pid in "${pids[@]}"; do kill "$pid" 2>/dev/null || true; done
  if [ -n "$started_pg" ]; then pg_ctlcluster $cluster stop || true; fi
}
trap stop EXIT

if ! pg_lsclusters -h | awk 'NR==1 {exit $4 != "online"}'; then
  pg_ctlcluster $cluster start
  started_pg=1
fi
psql_admin() { runuser -u postgres -- psql -qtA "$@"; }
[ "$(psql_admin -c "SELECT 1 FROM pg_roles WHERE rolname = 'polst'")" = 1 ] ||
  psql_admin -c "CREATE ROLE polst LOGIN PASSWORD 'polst'"
[ "$(psql_admin -c "SELECT 1 FROM pg_database WHERE datname = 'polstdb'")" = 1 ] ||
  psql_admin -c "CREATE DATABASE polstdb OWNER polst"
PGPASSWORD=polst PGOPTIONS="-c client_min_messages=warning" psql -q -h 127.0.0.1 -U polst -d polstdb -v ON_ERROR_STOP=1 -f src/App_Data/PolstDB.sql

dotnet build src/App.vbproj -nologo -v q
mkdir -p "$RUN" src/App_Data/mail
sed -e "s#@RUN@#$RUN#g; s#@SITE@#$ROOT/src#; s#@PORT@#$PORT#; s#@FASTCGI_PORT@#$FASTCGI_PORT#" nginx.conf > "$RUN/nginx.conf"
fastcgi-mono-server4 /applications=/:"$ROOT/src" /socket=tcp:127.0.0.1:"$FASTCGI_PORT" > "$RUN/fastcgi.log" 2>&1 &
pids+=($!)
/usr/sbin/nginx -c "$RUN/nginx.conf" &
pids+=($!)
for _ in $(seq 60); do
  curl -sf -o /dev/null "http://127.0.0.1:$PORT/Hospital.aspx" && break
  sleep 1
done

export SITE_URL="http://127.0.0.1:$PORT/" POLST_MAIL_DIR="$ROOT/src/App_Data/mail"
case "${1:-}" in
  start)
    for page in $PAGES; do echo "$SITE_URL$page.aspx"; done
    echo "Serving; Ctrl-C stops."
    wait ;;
  test)
    dotnet test tests/Polst.Tests.vbproj -nologo ;;
  *)
    echo "usage: $0 start|test" >&2; exit 2 ;;
esac
