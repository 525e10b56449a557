#!/usr/bin/env bash
# Starts the stand-ins for the outside programs (see README): PostgreSQL under the SQL Server
# stand-in (stubs/SqlServer, a TDS server on 127.0.0.1:$TDS_PORT), the catalogs it serves, and the
# SMTP server (python3-aiosmtpd on 127.0.0.1:587, mail into $STUB_DIR/mail).
set -eu
here=$(cd "$(dirname "$0")" && pwd)
STUB_DIR=${STUB_DIR:-/tmp/eldelor-stubs}
PG_PORT=${PG_PORT:-55432}
TDS_PORT=${TDS_PORT:-14330}
PGBIN=/usr/lib/postgresql/15/bin
mkdir -p "$STUB_DIR/mail/new" "$STUB_DIR/mail/cur" "$STUB_DIR/mail/tmp"
chmod 777 "$STUB_DIR"
as_pg() { if [ "$(id -u)" = 0 ]; then runuser -u postgres -- "$@"; else "$@"; fi; }
if [ ! -d "$STUB_DIR/pg" ]; then
  mkdir -p "$STUB_DIR/pg"; chown postgres "$STUB_DIR/pg" 2>/dev/null || true
  as_pg "$PGBIN/initdb" -D "$STUB_DIR/pg" -U postgres -A trust -E UTF8 --locale=C.UTF-8 >/dev/null
fi
as_pg "$PGBIN/pg_ctl" -D "$STUB_DIR/pg" -l "$STUB_DIR/pg.log" -o "-p $PG_PORT -k $STUB_DIR -c listen_addresses=127.0.0.1" -w status >/dev/null 2>&1 ||
  as_pg "$PGBIN/pg_ctl" -D "$STUB_DIR/pg" -l "$STUB_DIR/pg.log" -o "-p $PG_PORT -k $STUB_DIR -c listen_addresses=127.0.0.1" -w start >/dev/null
dotnet build "$here/SqlServer" -c Release -o "$STUB_DIR/tds" -v q -nologo >/dev/null
pkill -f "$STUB_DIR/tds/SqlServer.dll" 2>/dev/null || true
nohup dotnet "$STUB_DIR/tds/SqlServer.dll" --port "$TDS_PORT" \
  --pg "Host=127.0.0.1;Port=$PG_PORT;Username=postgres" \
  --load "ZenlenorLive=$here/../src/Database/Remote.sql" \
  --load "ZenlenorLiveOperatori=$here/../src/Database/Operatori.sql" \
  --load "PosBy=$here/PosMaster/PosMaster.sql" > "$STUB_DIR/tds.log" 2>&1 &
for i in $(seq 1 100); do grep -q "listening" "$STUB_DIR/tds.log" 2>/dev/null && break; sleep 0.2; done
grep -q "listening" "$STUB_DIR/tds.log" || { cat "$STUB_DIR/tds.log"; exit 1; }
pgrep -f "aiosmtpd.*127.0.0.1:587" >/dev/null ||
  nohup /usr/bin/python3 -m aiosmtpd -n -l 127.0.0.1:587 -c aiosmtpd.handlers.Mailbox "$STUB_DIR/mail" > "$STUB_DIR/smtp.log" 2>&1 &
echo "stand-ins up: SQL Server 127.0.0.1,$TDS_PORT (PostgreSQL $PG_PORT), SMTP 127.0.0.1:587, mail in $STUB_DIR/mail"
