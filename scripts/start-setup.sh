#!/usr/bin/env bash
# Starts the setup program as on a customer's disk: a GB folder ($RUN_DIR/GB) with the program in
# GB/Prog/GB_SqlSetup, under Mono with MONO_IOMAP=all, a registry of its own ($RUN_DIR/registry)
# and a home of its own, its working folder $RUN_DIR holding the drive C: (and c:, a link to it).
# With it run the stand-ins of stubs/: the web server (setup server and web service, reached as
# the HTTP proxy), the Windows programs (on PATH, recording into $RUN_DIR/windows-programs.log)
# the firewall manager (HNetCfg.dll beside the program) and SQL Server (instance GB_MSSQL_EXPRESS,
# its data in $RUN_DIR/sql-server).
# The folder is kept between starts (the second start reads the Run value that the first one
# wrote).
#   --fresh              lay the folder out anew
#   --no-gb              no Gb.exe above the program: the GB path comes from
#                        HKLM\SOFTWARE\GalmeTor S.p.A.\PathInstallazione (set to $RUN_DIR/GB)
#   --missing NAME       the setup server lacks the file NAME
#   --firewall-off       the firewall stand-in reports the firewall off
#   --packages-present   Access engine and Native Client in the registry, SQL 2005 BC marker file
#   --packages-downloaded  sqlncli.msi and SQLServer2005_BC.msi in C:\Gb\Servizio, as an earlier run
#                        downloaded them
#   --no-sql-server      the SQL Server stand-in is not started
#   --ssms-log ok|ko     SSMSInstall.log in the downloads folder, with the end or the error marker
set -euo pipefail
root="$(cd "$(dirname "$0")/.." && pwd)"
RUN_DIR="${RUN_DIR:-/tmp/galmetor-run}"
PORT="${SETUP_SERVER_PORT:-18080}"
fresh=0; gb=1; missing=""; packages=0; downloaded=0; sql=1; ssms=""
export HNETCFG_FIREWALL_ENABLED=true
while [ $# -gt 0 ]; do
    case "$1" in
        --fresh) fresh=1 ;;
        --no-gb) gb=0 ;;
        --missing) missing="$2"; shift ;;
        --firewall-off) HNETCFG_FIREWALL_ENABLED=false ;;
        --packages-present) packages=1 ;;
        --packages-downloaded) downloaded=1 ;;
        --no-sql-server) sql=0 ;;
        --ssms-log) ssms="$2"; shift ;;
    esac
    shift
done

dotnet build -v q -nologo "$root/stubs/HNetCfg/HNetCfg.vbproj" >/dev/null
[ $fresh = 1 ] && rm -rf "$RUN_DIR"
prog="$RUN_DIR/GB/Prog/GB_SqlSetup"
mkdir -p "$prog/FilesInstallazione" "$RUN_DIR/home" "$RUN_DIR/C:/Gb/Servizio"
[ -e "$RUN_DIR/c:" ] || ln -s "C:" "$RUN_DIR/c:"
cp -r "$root/GalmeTor.TorreZa/src/bin/Debug/net48/." "$root/stubs/HNetCfg/bin/Debug/net48/HNetCfg.dll" "$prog/"
if [ $gb = 1 ]; then touch "$RUN_DIR/GB/Gb.exe"; else rm -f "$RUN_DIR/GB/Gb.exe"; fi
# Mono maps the backslashes of a Windows path for some calls and not for others: File.Exists keeps
# c:\Gb\Servizio\ as one name, a working directory keeps its trailing backslash. The disk gives
# those folders both names, as Windows would.
ln -sfn FilesInstallazione "$prog/"'FilesInstallazione\'
ln -sfn C:/Gb/Servizio "$RUN_DIR/"'c:\Gb\Servizio\'
rm -f "$prog/FilesInstallazione/SSMSInstall.log"
[ "$ssms" = ok ] && echo "INF-Installazione terminata correttamente" > "$prog/FilesInstallazione/SSMSInstall.log"
[ "$ssms" = ko ] && echo "ERR-Errore nell'Installazione" > "$prog/FilesInstallazione/SSMSInstall.log"

# The registry: the Run key and the user's Environment exist on Windows; the GB install path is
# there when GB was installed.
mkdir -p "$RUN_DIR/home/.mono/registry/CurrentUser/environment"
machine="$RUN_DIR/registry/LocalMachine/software"
mkdir -p "$machine/microsoft/windows/currentversion/run"
value() { mkdir -p "$1"; printf '<values><value name="%s" type="string">%s</value></values>\n' "$2" "$3" > "$1/values.xml"; }
[ $gb = 1 ] || value "$machine/galmetor s.p.a./pathinstallazione" Path "$RUN_DIR/GB"
if [ $packages = 1 ]; then
    value "$RUN_DIR/registry/ClassesRoot/microsoft.ace.oledb.12.0" "" "Microsoft Office 12.0 Access Database Engine OLE DB Provider"
    value "$machine/odbc/odbcinst.ini/odbc drivers" "SQL Server Native Client 10.0" Installed
    touch "$RUN_DIR/C:/Gb/Servizio/SQLServer2005_BC_Installed.gb"
    ln -sf C:/Gb/Servizio/SQLServer2005_BC_Installed.gb "$RUN_DIR/"'c:\Gb\Servizio\SQLServer2005_BC_Installed.gb'
fi
# File.Exists finds an installer in C:\Gb\Servizio under its Windows name only; a link by that
# name is laid beside a file that is there (a dangling one would count as downloaded).
if [ $downloaded = 1 ]; then
    for file in sqlncli.msi SQLServer2005_BC.msi; do
        [ -e "$RUN_DIR/C:/Gb/Servizio/$file" ] || echo "stand-in of $file" > "$RUN_DIR/C:/Gb/Servizio/$file"
        ln -sf "C:/Gb/Servizio/$file" "$RUN_DIR/"'C:\Gb\Servizio\'"$file"
    done
fi

# The files of the setup server: stand-ins with the names that DownloadFiles asks for.
served="$RUN_DIR/server"
rm -rf "$served"; mkdir -p "$served/setup" "$served/Servizio/InstallazioneSQLServer2008"
for file in setup/GB.exe.zip setup/app.zip setup/lib.zip Servizio/DatabaseBrowserPortable.paf.exe \
    Servizio/InstallazioneSQLServer2008/SQLEXPR_x86_ENU.exe Servizio/InstallazioneSQLServer2008/SQLManagementStudio_x86_ENU.exe \
    Servizio/InstallazioneSQLServer2008/InstallazioneSSMS.bat Servizio/AccessDatabaseEngine.exe \
    Servizio/sqlncli_x64.msi Servizio/sqlncli_x86.msi Servizio/SQLServer2005_BC_x64.msi Servizio/SQLServer2005_BC_x86.msi; do
    [ "$(basename "$file")" = "$missing" ] || echo "stand-in of $(basename "$file")" > "$served/$file"
done
python3 "$root/stubs/web-server/server.py" --port "$PORT" --root "$served" --db "$RUN_DIR/webservice.db" > "$RUN_DIR/web-server.log" 2>&1 &
servers=$!
if [ $sql = 1 ]; then
    # The sa password is the one the setup program installs with and connects with.
    python3 "$root/stubs/sql-server/server.py" --port "${SQL_SERVER_PORT:-14330}" --sa-password '<SA_PASSWORD>' \
        --data "$RUN_DIR/sql-server" --schema "$root/GalmeTor.Core/src/Schema" > "$RUN_DIR/sql-server.log" 2>&1 &
    servers="$servers $!"
fi
trap 'kill $servers 2>/dev/null' EXIT

export MONO_IOMAP=all MONO_REGISTRY_PATH="$RUN_DIR/registry" HOME="$RUN_DIR/home"
export http_proxy="http://127.0.0.1:$PORT" PATH="$root/stubs/windows-programs:$PATH"
export WINDOWS_PROGRAMS_LOG="$RUN_DIR/windows-programs.log"
cd "$RUN_DIR"
mono "$prog/GalmeTor.TorreZa.exe"
