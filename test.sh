#!/usr/bin/env bash
# Builds Enterprise.sln and runs every test assembly under Mono (Xvfb when there is no display).
set -euo pipefail
cd "$(dirname "$0")"
dotnet build Enterprise.sln -nologo -v q -clp:ErrorsOnly
runner=$(ls ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe)
mkdir -p tests/results
asms=()
for a in tests/cs/bin/Debug/net48/Tests.Cs.dll tests/vb/bin/Debug/net48/Tests.Vb.dll; do
  [ -f "$a" ] && asms+=("$a")
done
export MONO_IOMAP=all
# The printer of 034: a private CUPS queue "Datei" that prints into a file (034_.../printer/cups.sh).
eval "$(034_SelvolioCommonDocumentPrinting/printer/cups.sh)"
xvfb=()
[ -z "${DISPLAY:-}" ] && command -v xvfb-run >/dev/null && xvfb=(xvfb-run -a)
rc=0
"${xvfb[@]}" mono "$runner" "${asms[@]}" -noshadow -xml tests/results/results.xml || rc=$?
python3 - <<'PY'
import xml.etree.ElementTree as E
r = E.parse('tests/results/results.xml').getroot()
n = lambda k: sum(int(a.get(k, 0)) for a in r.iter('assembly'))
print(f"{n('passed')} passed, {n('failed') + n('errors')} failed, {n('skipped')} skipped")
PY
exit $rc
