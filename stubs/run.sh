#!/usr/bin/env bash
# Runs the update checker against the update service stand-in on this machine.
# Usage: stubs/run.sh "<code>|<version>"   (PORT picks the stand-in's port, 8080 by default)
set -eu
root=$(cd "$(dirname "$0")/.." && pwd)
port=${PORT:-8080}
dotnet build "$root" -v q -nologo > /dev/null
mono "$root/stubs/UpdateService/bin/Debug/net48/UpdateServiceStub.exe" "$port" &
stub=$!
trap 'kill $stub 2> /dev/null' EXIT
until (exec 3<> "/dev/tcp/127.0.0.1/$port") 2> /dev/null; do
  kill -0 $stub || exit 1
  sleep 0.2
done
http_proxy="http://127.0.0.1:$port" mono "$root/src/bin/Debug/net48/GaldaBexUpdateService.exe" "$@"
