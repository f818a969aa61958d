#!/usr/bin/env bash
# Builds the whole solution and runs all its tests under Mono, on a virtual display, with a
# registry of their own (MONO_REGISTRY_PATH) and Windows paths mapped (MONO_IOMAP).
set -uo pipefail
cd "$(dirname "$0")/.."
export MONO_IOMAP=all
export MONO_REGISTRY_PATH="$(mktemp -d)"
log="$(mktemp)"
xvfb-run -a -s "-screen 0 1280x1024x24" dotnet test GalmeTor.slnx 2>&1 | tee "$log"
status=${PIPESTATUS[0]}
passed=$(grep -oE 'Passed: +[0-9]+' "$log" | awk '{s+=$2} END {print s+0}')
failed=$(grep -oE 'Failed: +[0-9]+' "$log" | awk '{s+=$2} END {print s+0}')
echo "$passed passed, $failed failed"
exit $status
