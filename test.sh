#!/bin/bash
# Builds everything, starts a fresh copy of the site on its own ports with a fresh data folder,
# runs the tests under Mono with xunit's console runner, stops the site, and prints the counts.
ROOT="$(cd "$(dirname "$0")" && pwd)"
cd "$ROOT"
export MONO_IOMAP=all
dotnet build BrisaTo.slnx -v q -nologo > build.log 2>&1 || { cat build.log; exit 1; }

T="$(mktemp -d)"
cp -r web "$T/web"
sed -i -e "s#value=\"\./data#value=\"./$(realpath --relative-to="$ROOT" "$T")/data#" -e "s#127.0.0.1,1433;#127.0.0.1,11433;#" "$T/web/web.config"
mkdir -p "$T/data" && sed 's/^port=25$/port=10025/' config/config.ini > "$T/data/config.ini"
PORT=18080 FCGI_PORT=19000 WEB="$T/web" ./start.sh > "$T/site.log" 2>&1 &
SITE=$!
for i in $(seq 1 90); do
  curl -s -o /dev/null http://127.0.0.1:18080/login.aspx && break
  sleep 1
done

RUNNER="$(find "$(dotnet nuget locals global-packages -l | sed 's/^[^:]*: *//')"/xunit.runner.console/2.9.3/tools/net472 -name xunit.console.exe)"
SITE_URL=http://127.0.0.1:18080 SITE_WEB="$T/web" SITE_DB="$(sed -n 's/.*key="connString" value="\([^"]*\)".*/\1/p' "$T/web/web.config")" mono "$RUNNER" tests/bin/Debug/net48/Site.Tests.dll -noshadow -xml "$T/results.xml"
RC=$?

kill -TERM $SITE; wait $SITE 2>/dev/null
python3 - "$T/results.xml" <<'PY'
import sys, xml.etree.ElementTree as ET
a = ET.parse(sys.argv[1]).getroot().find("assembly")
print(f"{a.get('passed')} passed, {int(a.get('failed')) + int(a.get('errors', 0))} failed")
PY
rm -rf "$T"
exit $RC
