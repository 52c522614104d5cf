#!/usr/bin/env bash
# Stops what example/start.sh and db/start.sh started.
cd "$(dirname "$0")/../.run" 2>/dev/null || exit 0
for f in nginx.master fastcgi sqlserver; do
  [[ -f $f.pid ]] && kill "$(cat $f.pid)" 2>/dev/null
  rm -f $f.pid
done
if [[ -f postgresql.started ]]; then
  pg_ctlcluster "$(ls /etc/postgresql | head -n 1)" main stop
  rm -f postgresql.started
fi
exit 0
