#!/usr/bin/env bash
# Starts the setup program as on a customer's disk: a GB folder ($RUN_DIR/GB) with the program in
# GB/Prog/GB_SqlSetup, under Mono with MONO_IOMAP=all, a registry of its own ($RUN_DIR/registry)
# and a home of its own. The folder is kept between starts (the second start of S1 reads the Run
# value that the first one wrote).
#   --fresh   lay the folder out anew
#   --no-gb   no Gb.exe above the program: the GB path comes from
#             HKLM\SOFTWARE\GalmeTor S.p.A.\PathInstallazione (set to $RUN_DIR/GB)
set -euo pipefail
root="$(cd "$(dirname "$0")/.." && pwd)"
RUN_DIR="${RUN_DIR:-/tmp/galmetor-run}"
fresh=0; gb=1
for arg in "$@"; do
    case "$arg" in
        --fresh) fresh=1 ;;
        --no-gb) gb=0 ;;
    esac
done

dotnet build -v q -nologo "$root/003_GalmeTor/src/App.vbproj" >/dev/null
[ $fresh = 1 ] && rm -rf "$RUN_DIR"
prog="$RUN_DIR/GB/Prog/GB_SqlSetup"
mkdir -p "$prog" "$RUN_DIR/home"
cp -r "$root/003_GalmeTor/src/bin/Debug/net48/." "$prog/"
if [ $gb = 1 ]; then touch "$RUN_DIR/GB/Gb.exe"; else rm -f "$RUN_DIR/GB/Gb.exe"; fi

# The Run key exists on Windows; the GB install path is in the registry when GB was installed.
machine="$RUN_DIR/registry/LocalMachine/software"
mkdir -p "$machine/microsoft/windows/currentversion/run"
if [ $gb = 0 ]; then
    mkdir -p "$machine/galmetor s.p.a./pathinstallazione"
    printf '<values><value name="Path" type="string">%s</value></values>\n' "$RUN_DIR/GB" \
        > "$machine/galmetor s.p.a./pathinstallazione/values.xml"
fi

export MONO_IOMAP=all MONO_REGISTRY_PATH="$RUN_DIR/registry" HOME="$RUN_DIR/home"
cd "$RUN_DIR"
exec mono "$prog/GalmeTor.TorreZa.exe"
