#!/usr/bin/env bash
# Starts the suite: ./start.sh <command> [args...]; with no command it lists them. Build first with ./test.sh.
here=$(cd "$(dirname "$0")" && pwd)
exe="$here/start/bin/Debug/net48/start.exe"
[ -f "$exe" ] || { echo "start is not built: run ./test.sh first" >&2; exit 1; }
export MONO_IOMAP=all
eval "$("$here/034_SelvolioCommonDocumentPrinting/printer/cups.sh")"
if [ -z "${DISPLAY:-}" ] && command -v xvfb-run >/dev/null; then
  exec xvfb-run -a mono "$exe" "$@"
fi
exec mono "$exe" "$@"
