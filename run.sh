#!/usr/bin/env bash
# Builds the installer, starts the update-service stand-in on 127.0.0.1 and points the built BelraNia.exe.config at it,
# puts the command-shell stand-ins on PATH, then: "./run.sh test" runs the tests, "./run.sh start" starts the installer.
# Both need an X display in $DISPLAY.
set -eu
cd "$(dirname "$0")"
case "${1:-}" in test|start) ;; *) echo "usage: ./run.sh test|start"; exit 2 ;; esac
address=http://127.0.0.1:${UPDATE_SERVICE_PORT:-8731}/SoftProAddinInstall.asmx
dotnet build -nologo -v q tests/Tests.vbproj
dotnet build -nologo -v q stubs/UpdateService/UpdateService.vbproj
sed -i -e "s#https://www.addinservice.example/SoftProAddinInstall.asmx#$address#" -e 's#mode="Transport"#mode="None"#' src/bin/Debug/net48/BelraNia.exe.config
export MONO_IOMAP=all PATH=$PWD/stubs/bin:$PATH
log=$(mktemp)
mono stubs/UpdateService/bin/Debug/net48/UpdateService.exe "$address" stubs/files > "$log" 2>&1 &
service=$!
trap 'kill $service 2>/dev/null; rm -f "$log"' EXIT
for _ in $(seq 100); do grep -q listening "$log" && break; kill -0 $service 2>/dev/null || break; sleep 0.2; done
cat "$log"; grep -q listening "$log"
if [ "$1" = test ]; then
  cp src/bin/Debug/net48/BelraNia.exe.config tests/bin/Debug/net48/Tests.dll.config
  mono "${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe" tests/bin/Debug/net48/Tests.dll -noshadow "${@:2}"
else
  mono src/bin/Debug/net48/BelraNia.exe
fi
