#!/bin/bash
# Builds everything and runs all tests: the SQL Server stand-in is started on this machine for
# them, and the window tests run on a virtual display; what they leave in TMPDIR goes with it.
set -e
cd "$(dirname "$0")"
dotnet build Tpv.slnx
datos=$(mktemp -d)
python3 stubs/sqlserver.py --data "$datos" &
servidor=$!
trap 'kill $servidor; rm -rf "$datos"' EXIT
TMPDIR="$datos" MONO_IOMAP=all xvfb-run -a -s "-screen 0 1024x768x24" dotnet test Tpv.slnx --no-build
