#!/usr/bin/env bash
# Stand-in for the accounting program behind SystemSettings/QuickBooksInterface.vb (not the real program or driver).
# Registers the SQLite ODBC driver under the driver name ConnectToQuickBooks uses, and makes the company file as
# an SQLite database from schema.sql. Its connection string has no Database key, so the SQLite driver opens a file
# named as the whole connection string in the working directory: the script hands that same string to isql, so the
# driver itself creates the file where the export will open it.
# Usage: stubs/QuickBooks/setup.sh [DIR]   (DIR: the directory the export runs in; default the current one)
set -euo pipefail
schema="$(cd "$(dirname "$0")" && pwd)/schema.sql"
driver='QODBC Driver for QuickBooks'
connect="Driver={$driver};DFQ=C:\\Program Files\\Intuit\\QuickBooks Enterprise\\Example Company QB Enterprise.QBW;OLE DB Services=-2;"

need=()
for p in unixodbc libsqliteodbc; do dpkg -s "$p" >/dev/null 2>&1 || need+=("$p"); done
if [ ${#need[@]} -gt 0 ]; then
  apt-get update -qq
  DEBIAN_FRONTEND=noninteractive apt-get install -y -qq "${need[@]}" >/dev/null
fi

if ! odbcinst -q -d -n "$driver" >/dev/null 2>&1; then
  printf '[%s]\nDescription=SQLite3 ODBC driver (stand-in)\nDriver=libsqlite3odbc.so\n' "$driver" > /tmp/qb-driver.ini
  odbcinst -i -d -f /tmp/qb-driver.ini >/dev/null
fi

cd "${1:-.}"
rm -f "$connect"
# isql runs one statement a line, stops at a blank line and exits 0 on errors: fail on any error it prints.
err=$(isql -b -k "$connect" < "$schema" 2>&1 >/dev/null) || true
[ -z "$err" ] || { echo "$err" >&2; exit 1; }
echo "company file: $(pwd)/$connect"
