#!/usr/bin/env bash
# Starts mymovies.exe as its installer leaves it: lays out the install folder (the build output,
# its config kept when it exists, renvivan.dll in Modules, the localization and images) and the
# database folder (mymovies.mdb made from src/mymovies.sql, kept when it exists, Covers and
# Photos), names both in Mono's registry (InstallPath and DatabasePath under
# HKLM\Software\My Movies, keeping a DatabasePath that is already there) and runs the program
# under Mono.
#   MYMOVIES_HOME   the folder that holds install/ and database/ (default ~/mymovies)
#   --install-only  lays everything out and stops there
#   WEBSITE_PORT    the port of the stand-in web site (stubs/WebSite), started when nothing
#                   listens there yet, and the http_proxy of the program (default 8118)
set -euo pipefail
here=$(cd "$(dirname "$0")" && pwd)
home=${MYMOVIES_HOME:-$HOME/mymovies}
home=${home%/}
install=$home/install/
database=$home/database/
build=$here/src/bin/Debug/net48

mkdir -p "$install/Modules" "$install/Temp" "$install/Localization" "$install/Images" \
         "$database/Covers" "$database/Photos"
cp "$build"/*.exe "$build"/*.dll "$install"
[ -f "$install/mymovies.exe.config" ] || cp "$build"/mymovies.exe.config "$install"
cp "$here/../002_renvivan/src/bin/Debug/net48/renvivan.dll" "$install/Modules/"
cp "$here"/src/Localization/*.xml "$install/Localization/"
cp "$here"/src/Images/*.png "$install/Images/"
mkdir -p "$install/ListViews"
cp "$here"/src/ListViews/*.xml "$install/ListViews/"
[ -f "$database/mymovies.mdb" ] || sqlite3 "$database/mymovies.mdb" < "$here/src/mymovies.sql"

registry="${MONO_REGISTRY_PATH:-/etc/mono/registry}/LocalMachine/software/my movies"
mkdir -p "$registry"
# A DatabasePath already named there (Database > Open) is kept while its mymovies.mdb exists.
kept=$(tr '\n' ' ' 2>/dev/null < "$registry/values.xml" | sed -n 's|.*name="DatabasePath"[^>]*>\([^<]*\)<.*|\1|p' || true)
if [ -n "$kept" ] && [ -f "${kept}mymovies.mdb" ]; then database=$kept; fi
cat > "$registry/values.xml" <<VALUES
<values>
<value name="InstallPath" type="string">$install</value>
<value name="DatabasePath" type="string">$database</value>
</values>
VALUES

[ "${1:-}" = --install-only ] && exit 0

# The web sites that the data provider and the update check read: the stand-in site in stubs/,
# started once, as the program's proxy.
port=${WEBSITE_PORT:-8118}
if ! (exec 3<>/dev/tcp/127.0.0.1/$port) 2>/dev/null; then
  nohup mono "$here/../stubs/WebSite/bin/Debug/net48/WebSite.exe" "$port" >/dev/null 2>&1 &
  sleep 1
fi
export http_proxy=http://127.0.0.1:$port
export MONO_IOMAP=all
# Mono's System.Web reads appSettings for its own settings map before it reads httpRuntime, and
# fails on the <restrictions> that collection.SetRestriction keeps there, so HtmlDecode would throw.
export MONO_ASPNET_INHIBIT_SETTINGSMAP=1
cd "$install"
exec mono mymovies.exe
