#!/usr/bin/env bash
# STAND-IN for the Windows programs that the setup program starts (msiexec.exe, cmd.exe,
# SQLEXPR_x86_ENU.exe, unzip.exe, GB.exe, Shutdown), which are not to be had here. Each name in
# this folder is a link to this script; with the folder on PATH, a program started by its bare
# name runs it. It appends "name arguments" to $WINDOWS_PROGRAMS_LOG and ends as the real program
# does on success (exit code 0).
name="$(basename "$0")"
echo "$name $*" >> "${WINDOWS_PROGRAMS_LOG:-/tmp/windows-programs.log}"
case "$name" in
    SQLEXPR_x86_ENU.exe)
        # A finished install leaves the instance: its Setup values in the registry (the one of
        # MONO_REGISTRY_PATH) and its sqlservr.exe (in $PROGRAM_FILES, else beside that registry).
        case " $* " in *" /ACTION=Install "*" /INSTANCENAME=GB_MSSQL_EXPRESS "*) ;; *) exit 0 ;; esac
        root="${PROGRAM_FILES:-$(dirname "${MONO_REGISTRY_PATH:?}")}/Microsoft SQL Server/MSSQL10_50.GB_MSSQL_EXPRESS/MSSQL"
        mkdir -p "$root/Binn" "$root/DATA"
        touch "$root/Binn/sqlservr.exe"
        key="$MONO_REGISTRY_PATH/LocalMachine/software/microsoft/microsoft sql server/mssql10_50.gb_mssql_express/setup"
        mkdir -p "$key"
        printf '<values><value name="SQLBinRoot" type="string">%s</value><value name="SQLDataRoot" type="string">%s</value></values>\n' \
            "$root/Binn" "$root" > "$key/values.xml"
        ;;
esac
exit 0
