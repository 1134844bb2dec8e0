#!/usr/bin/env bash
# ./run.sh test  : installs what is missing, builds, runs all tests, prints "N passed, N failed".
# ./run.sh start : the same set-up, then starts the host stand-in with the plug-in.
set -euo pipefail
cd "$(dirname "$0")"

packages="mono-runtime libmono-system-windows-forms4.0-cil libmono-system-xml-linq4.0-cil mono-devel libgdiplus xvfb mosquitto mosquitto-clients"
missing=""
for p in $packages; do dpkg -s "$p" >/dev/null 2>&1 || missing="$missing $p"; done
if [ -n "$missing" ]; then
    apt-get update -qq && DEBIAN_FRONTEND=noninteractive apt-get install -y -qq $missing >/dev/null
fi

dotnet build Sumup.slnx -nologo -v q

unset LC_ALL
export LANG=de_DE.UTF-8
children=()
trap 'for c in "${children[@]}"; do kill "$c" 2>/dev/null || true; done' EXIT
if [ -z "${DISPLAY:-}" ]; then
    Xvfb :97 -screen 0 1024x768x24 -nolisten tcp >/dev/null 2>&1 & children+=($!)
    export DISPLAY=:97
    sleep 1
fi

if ! (echo >/dev/tcp/127.0.0.1/1883) 2>/dev/null; then
    printf 'listener 1883 127.0.0.1\nallow_anonymous true\n' > /tmp/sumup-mosquitto.conf
    mosquitto -c /tmp/sumup-mosquitto.conf >/dev/null 2>&1 & children+=($!)
    sleep 1
fi

export BRIDGE_LOG="$PWD/bridge.log"
if ! (echo >/dev/tcp/127.0.0.1/62128) 2>/dev/null; then
    mono stubs/Bridge/bin/Debug/net48/Bridge.exe > "$BRIDGE_LOG" 2>&1 & children+=($!)
    for _ in $(seq 50); do (echo >/dev/tcp/127.0.0.1/62128) 2>/dev/null && break; sleep 0.2; done
fi

case "${1:-}" in
test)
    cd tests/Sumup.Tests/bin/Debug/net48
    runner="${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
    status=0
    mono "$runner" Sumup.Tests.dll -parallel none | tee test-output.txt || status=$?
    summary=$(grep -o 'Total: [0-9]*, Errors: [0-9]*, Failed: [0-9]*, Skipped: [0-9]*' test-output.txt | tail -1)
    read -r total errors failed skipped <<<"$(echo "$summary" | tr -dc '0-9 ' | tr -s ' ')"
    echo "$((total - errors - failed - skipped)) passed, $((errors + failed)) failed, $skipped skipped"
    exit "$status"
    ;;
start)
    cd stubs/Host/bin/Debug/net48
    mono Program.exe
    ;;
*)
    echo "usage: $0 test|start" >&2
    exit 2
    ;;
esac
