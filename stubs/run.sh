#!/usr/bin/env bash
# Builds the program, starts the stand-ins of stubs/ on this machine, and with them either runs the
# tests (`bash stubs/run.sh test`) or starts the program (`bash stubs/run.sh start`); the stand-ins
# stop when it ends. What the stand-ins receive lies under $STUBS_DATA (default /tmp/monitor-stubs).
set -euo pipefail
top=$(cd "$(dirname "$0")/.." && pwd)
mode=${1:-start}
export STUBS_DATA=${STUBS_DATA:-/tmp/monitor-stubs}
settings=/usr/share/VELSAVIO/Monitor   # the program's settings and log folder under Mono

dotnet build -nologo -v q "$top/src/Monitor.vbproj"
dotnet build -nologo -v q "$top/stubs/WebStubs/WebStubs.vbproj"
dotnet build -nologo -v q "$top/stubs/Installer/Installer.vbproj"
[ "$mode" != test ] || dotnet build -nologo -v q "$top/tests/Monitor.Tests.vbproj"

# Data: the update site's files with the installer stand-in.
mkdir -p "$STUBS_DATA"/{certs,mail/{tmp,new,cur},weblogger/{stations,commands,profiles}}
rm -rf "$STUBS_DATA/site" && cp -r "$top/stubs/site" "$STUBS_DATA/site"
cp "$top/stubs/Installer/bin/Debug/net48/Installer.exe" "$STUBS_DATA/site/www.velsavio.example/downloads/installer.exe"

# The certificate of the web logger and the update site, for the host names localhost and
# www.velsavio.example, signed by a CA that Mono trusts. Each CA has its own subject: cert-sync drops a
# trusted CA of the same subject and does not add the new one.
certs=$STUBS_DATA/certs
if ! grep -qs www.velsavio.example "$certs/ext.cnf"; then
  openssl req -x509 -newkey rsa:2048 -nodes -days 3650 -subj "/CN=Monitor stand-in CA $(date +%s.%N)" \
    -keyout "$certs/ca.key" -out "$certs/ca.pem" 2>/dev/null
  openssl req -newkey rsa:2048 -nodes -subj "/CN=localhost" -keyout "$certs/server.key" -out "$certs/server.csr" 2>/dev/null
  printf 'subjectAltName=DNS:localhost,DNS:www.velsavio.example\nextendedKeyUsage=serverAuth\n' > "$certs/ext.cnf"
  openssl x509 -req -in "$certs/server.csr" -CA "$certs/ca.pem" -CAkey "$certs/ca.key" -CAcreateserial \
    -days 3650 -extfile "$certs/ext.cnf" -out "$certs/server.pem" 2>/dev/null
fi
cert-sync --quiet --user "$certs/ca.pem" >/dev/null

# The servers: web logger (https://localhost:8443), update site proxy (port 3128), SMTP (port 25).
for port in 8443 3128 25; do
  ! (exec 3<>/dev/tcp/127.0.0.1/$port) 2>/dev/null || { echo "port $port is in use: stop what holds it" >&2; exit 1; }
done
pids=()
trap 'kill "${pids[@]}" 2>/dev/null || true' EXIT
dotnet "$top/stubs/WebStubs/bin/Debug/net10.0/WebStubs.dll" "$STUBS_DATA" 8443 "$certs/server.pem" "$certs/server.key" 3128 \
  >> "$STUBS_DATA/webstubs.log" 2>&1 & pids+=($!)
/usr/bin/python3 -m aiosmtpd -n -l localhost:25 -c aiosmtpd.handlers.Mailbox "$STUBS_DATA/mail" \
  >> "$STUBS_DATA/smtp.log" 2>&1 & pids+=($!)
for port in 8443 3128 25; do
  for _ in $(seq 50); do (exec 3<>/dev/tcp/127.0.0.1/$port) 2>/dev/null && break; sleep 0.2; done
done
kill -0 "${pids[@]}" || { echo "a stand-in did not start: see $STUBS_DATA/*.log" >&2; exit 1; }

export MONO_IOMAP=all http_proxy=http://127.0.0.1:3128 no_proxy=localhost PATH="$top/stubs/path:$PATH"
display=(); [ -n "${DISPLAY:-}" ] || display=(xvfb-run -a -s "-screen 0 1024x768x24")
case "$mode" in
  test)
    "${display[@]}" mono "$HOME/.nuget/packages/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe" \
      "$top/tests/bin/Debug/net48/Monitor.Tests.dll" -noappdomain -parallel none "${@:2}" ;;
  start)
    mkdir -p "$settings"
    cp -n "$top"/src/bin/Debug/net48/Settings/* "$settings/"
    "${display[@]}" mono "$top/src/bin/Debug/net48/Monitor.exe" ;;
  *) echo "usage: bash stubs/run.sh test|start" >&2; exit 2 ;;
esac
