#!/usr/bin/env bash
# Stand-in for a printer (034): a private CUPS scheduler (package cups) with one queue "Datei" whose output goes into a file.
# Only processes that get CUPS_SERVER see it. Prints the line to export: eval "$(034_SelvolioCommonDocumentPrinting/printer/cups.sh)"
here=$(cd "$(dirname "$0")" && pwd)
dir=${CUPS_STANDIN_DIR:-/tmp/cups-standin}
command -v cupsd >/dev/null || exit 0
if ! CUPS_SERVER="$dir/cups.sock" lpstat -r 2>/dev/null | grep -q "is running"; then
  mkdir -p "$dir"/spool "$dir"/cache "$dir"/log "$dir"/run "$dir"/out "$dir"/ppd
  printf 'Listen %s/cups.sock\nLogLevel warn\n<Location />\n  Order allow,deny\n  Allow all\n</Location>\n' "$dir" > "$dir/cupsd.conf"
  printf 'ServerRoot %s\nRequestRoot %s/spool\nCacheDir %s/cache\nStateDir %s/run\nTempDir %s/spool\nErrorLog %s/log/error_log\nAccessLog %s/log/access_log\nPageLog %s/log/page_log\nUser lp\nGroup lp\nServerBin /usr/lib/cups\nDataDir /usr/share/cups\nFileDevice Yes\n' \
    "$dir" "$dir" "$dir" "$dir" "$dir" "$dir" "$dir" "$dir" > "$dir/cups-files.conf"
  printf '<DefaultPrinter Datei>\nInfo Datei\nDeviceURI file://%s/out/print.ps\nState Idle\nAccepting Yes\nShared No\n</DefaultPrinter>\n' "$dir" > "$dir/printers.conf"
  cp "$here/Datei.ppd" "$dir/ppd/Datei.ppd"
  chown -R lp:lp "$dir/spool" "$dir/cache" "$dir/out" 2>/dev/null
  cupsd -c "$dir/cupsd.conf" -s "$dir/cups-files.conf" || exit 0
  for _ in 1 2 3 4 5 6 7 8 9 10; do [ -S "$dir/cups.sock" ] && break; sleep 0.5; done
fi
echo "export CUPS_SERVER=$dir/cups.sock"
