#!/usr/bin/env bash
# Sets up, as root and idempotently, the stand-ins that VersionMgt's jobs reach (README names each):
# - the vendor's download servers: nginx on 127.0.0.1:443 serving $WWW/<host>/ for every https
#   host the code names, through /etc/hosts lines and a self-signed certificate trusted by Mono;
# - kernel32 (kernel32.c -> libkernel32.so), WScript.Shell and the installed programs (StandIn.exe),
#   built into stubs/out/, whence start.sh and the tests place them beside VersionMgt.exe;
# - a display: Xvfb :99 with openbox, when DISPLAY is not set.
set -euo pipefail
here=$(cd "$(dirname "$0")" && pwd)
WWW=/srv/versionmgt
hosts="files files1 files2 files3 files4 downloads downloads-a downloads-b downloads-c downloads-d versions"

# the stand-ins and the program
mkdir -p "$here/out"
gcc -shared -fPIC -O2 -o "$here/out/libkernel32.so" "$here/kernel32.c"
dotnet build -nologo -v q "-clp:ErrorsOnly;NoSummary" "$here/StandIn/StandIn.vbproj" -o "$here/out"
dotnet build -nologo -v q "-clp:ErrorsOnly;NoSummary" "$here/../src/VersionMgt.vbproj"

# the download tree: every file the code downloads from each host
rm -rf "$WWW" && for h in $hosts; do mkdir -p "$WWW/$h.example"; done
placeholder() { for f in "${@:2}"; do mkdir -p "$(dirname "$WWW/$1.example/$f")"; echo "placeholder: $f" > "$WWW/$1.example/$f"; done; }
program() { for f in "${@:2}"; do cp "$here/out/StandIn.exe" "$WWW/$1.example/$f"; done; }
placeholder downloads System.Data.SqlClient.dll WebView2Loader-x64.dll WebView2Loader-arm64.dll WebView2Loader-x86.dll WebView2WinForms.dll WebView2Core.dll
truncate -s 38K "$WWW/downloads.example/WebView2WinForms.dll"   # FrmBrowser checks these two sizes
truncate -s 490K "$WWW/downloads.example/WebView2Core.dll"
program downloads TaxBrowser.exe
echo -n 1.2 > "$WWW/versions.example/Ver12.txt"
placeholder files zxing.dll
for n in 1 3 5 6 7 8 11 15 16 17; do echo -n 1.2 > "$WWW/files1.example/Ver$n.txt"; done
program files1 ExpenseBook0.exe QuickTax0.exe QuickHR0.exe
placeholder files2 s2ndPY.qdb
placeholder files3 zxing.dll SQLCE4.0/sqlceca40.dll SQLCE4.0/sqlcecompact40.dll SQLCE4.0/sqlceer40EN.dll SQLCE4.0/sqlceme40.dll SQLCE4.0/sqlceqp40.dll SQLCE4.0/sqlcese40.dll SQLCE4.0/System.Data.SqlServerCe.dll
placeholder files4 System.Data.SqlClient.dll
placeholder downloads-a ini.tbl
program downloads-a EasyTax.exe TaxInvoices.exe SalesInvoices.exe InvoiceReader.exe
placeholder downloads-b ini.tbl s2ndPY.qdb SPBM.tbl
program downloads-b AutoInvoice.exe EasyVAT.exe
placeholder downloads-c ini.tbl
program downloads-c e-Invoice.exe EasyADM.exe ExpenseBook.exe
placeholder downloads-d ini.tbl
program downloads-d QuickTax.exe QuickHR.exe

# TLS: one self-signed certificate naming every host, trusted by Mono
mkdir -p /etc/versionmgt
if [ ! -f /etc/versionmgt/cert.pem ]; then
  san=$(for h in $hosts; do printf 'DNS:%s.example,' "$h"; done)
  openssl req -x509 -newkey rsa:2048 -nodes -days 3650 -subj "/CN=VersionMgt download stand-in" \
    -addext "subjectAltName=${san%,}" -addext "basicConstraints=critical,CA:TRUE" \
    -keyout /etc/versionmgt/key.pem -out /etc/versionmgt/cert.pem 2>/dev/null
fi
cert-sync --user /etc/versionmgt/cert.pem >/dev/null
for h in $hosts; do grep -q " $h.example\$" /etc/hosts || echo "127.0.0.1 $h.example" >> /etc/hosts; done
cat > /etc/nginx/conf.d/versionmgt.conf <<CONF
server {
    listen 127.0.0.1:443 ssl;
    server_name $(for h in $hosts; do printf '%s.example ' "$h"; done);
    ssl_certificate /etc/versionmgt/cert.pem;
    ssl_certificate_key /etc/versionmgt/key.pem;
    root $WWW/\$host;
}
CONF
if pgrep -x nginx >/dev/null; then nginx -s reload; else nginx; fi

# a display with a window manager (Form.Activated needs one)
if [ -z "${DISPLAY:-}" ] && ! pgrep -x Xvfb >/dev/null; then
  (Xvfb :99 -screen 0 1024x768x24 >/dev/null 2>&1 &) && sleep 2 && (DISPLAY=:99 openbox >/dev/null 2>&1 &)
fi
