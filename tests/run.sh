#!/usr/bin/env bash
# Builds everything and runs all tests under Mono and Xvfb, with a fresh home and host each run.
set -e
cd "$(dirname "$0")/.."
. stubs/host.sh
host_build
dotnet build 002_indexNET/example/indexNET.example.vbproj -nologo -v q
dotnet build tests/aviNET.tests.vbproj -nologo -v q
export HOME=$(mktemp -d) AVINET_HOST=$(mktemp -d)
OUT=$ROOT/tests/bin/Debug/net48
host_layout "$OUT"
cd "$OUT"
xvfb-run -a -s "-screen 0 1280x1024x24" mono aviNET.tests.exe
