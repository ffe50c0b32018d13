#!/usr/bin/env bash
# Starts VersionMgt with its stand-ins (setup.sh), from an empty working folder, on $DISPLAY (else :99).
# Given a name, it starts a copy of the exe under that name, e.g. stubs/start.sh '浏览器.exe',
# stubs/start.sh 'Uninstall.exe' or stubs/start.sh '\EasyVAT.exe' (a name the StartsWith rules see).
set -euo pipefail
here=$(cd "$(dirname "$0")" && pwd)
"$here/setup.sh" >/dev/null
export DISPLAY=${DISPLAY:-:99}
app=$(mktemp -d /tmp/versionmgt.XXXXXX)
name=${1:-VersionMgt.exe}
cp "$here/../src/bin/Debug/net48/VersionMgt.exe" "$app/$name"
cp "$here/out/libkernel32.so" "$here/out/StandIn.exe" "$app/"
mkdir "$app/work" && cd "$app/work"
# the settings file's Windows name \Dorvera.tbl is one literal file name here, which DataTable.ReadXml
# reads as Dorvera.tbl: a link joins the two
ln -s '\Dorvera.tbl' Dorvera.tbl
echo "program: $app/$name  working folder: $app/work"
exec mono "$app/$name"
