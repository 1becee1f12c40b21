#!/usr/bin/env bash
# Builds the whole repository and runs every test; the last line is "N passed, N failed".
set -uo pipefail
cd "$(dirname "$0")/.."
export MONO_IOMAP=all
dotnet build Signer.slnx -v q -nologo || exit 1

# The services of the GalmeTix tests: a display with a tray, the token, the certificate store, the mail servers.
svc=$PWD/build/test-services
[ -d "$svc/mail" ] && stubs/mail-servers.sh "$svc/mail" stop
rm -rf "$svc" && mkdir -p "$svc"
Xvfb :91 -screen 0 1280x1024x24 >/dev/null 2>&1 & xvfb=$!
export DISPLAY=:91
for i in $(seq 50); do [ -e /tmp/.X11-unix/X91 ] && break; sleep 0.1; done
trayer --edge bottom --align right >/dev/null 2>&1 & tray=$!
trap 'stubs/mail-servers.sh "$svc/mail" stop; kill $tray $xvfb' EXIT
scripts/make-token.sh "$svc/token" 1234 >/dev/null || exit 1
export SOFTHSM2_CONF=$svc/token/softhsm2.conf XDG_CONFIG_HOME=$svc/config
scripts/make-cert.sh "$svc/cert" >/dev/null || exit 1
stubs/mail-servers.sh "$svc/mail" signer@localhost secret || exit 1
log=$(mktemp)
dotnet test Signer.slnx --no-build -nologo 2>&1 | tee "$log"
status=${PIPESTATUS[0]}
passed=$(grep -oE 'Passed: +[0-9]+' "$log" | awk '{s+=$2} END {print s+0}')
failed=$(grep -oE 'Failed: +[0-9]+' "$log" | awk '{s+=$2} END {print s+0}')
[ "$status" -eq 0 ] || [ "$failed" -gt 0 ] || failed=1
echo "$passed passed, $failed failed"
[ "$status" -eq 0 ]
