#!/usr/bin/env bash
# Starts IxvoRia under Mono in a virtual X display (Xvfb), with the stand-ins of stubs/ in place.
# Usage: ./run-ixvoria.sh [album.alm]      (DISPLAY set: shown there instead of a new Xvfb)
set -u
here=$(cd "$(dirname "$0")" && pwd)
OUT=$here/src/bin/Release/net48
[ -f "$OUT/IxvoRia.exe" ] || dotnet build -c Release -nologo -v q "$here/src/IxvoRia.vbproj" || exit 1
# Mono config: the system one with gdiplus sent to the interposer of stubs/native
sed "s|<dllmap dll=\"gdiplus\" target=\"libgdiplus.so.0\" os=\"!windows\"/>|<dllmap dll=\"gdiplus\" target=\"$OUT/libwinshim.so\" os=\"!windows\"/>|" /etc/mono/config > "$OUT/mono.config"
# printers: Mono's System.Drawing asks libcups.so.2 for them; a link to the stand-in answers (stubs/native)
mkdir -p "$OUT/cups" && ln -sf ../libwinshim.so "$OUT/cups/libcups.so.2"
export LD_LIBRARY_PATH=$OUT/cups${LD_LIBRARY_PATH:+:$LD_LIBRARY_PATH}
# App Paths\excel.exe points at the Excel stand-in, so GetExcelVersion picks the .xlsx output
d="$HOME/.mono/registry/CurrentUser/software/microsoft/windows/currentversion/app paths/excel.exe"
mkdir -p "$d" && printf '<values>\n<value name="" type="string">%s</value>\n</values>\n' "$OUT/Microsoft.Office.Interop.Excel.dll" > "$d/values.xml"
# the program expects a Japanese system (ANSI code page 932); the help viewer must not block
export LANG=ja_JP.UTF-8 LC_ALL=ja_JP.UTF-8 MONO_IOMAP=all MONO_HELP_VIEWER=/bin/true
# a URL is opened through xdg-open; without one on the host, the stand-in of stubs/host
command -v xdg-open >/dev/null || export PATH="$here/stubs/host:$PATH"
album=()
[ $# -gt 0 ] && album=("$(cd "$(dirname "$1")" && pwd)/$(basename "$1")")
if [ -n "${DISPLAY:-}" ]; then
  exec mono ${MONO_OPTS:-} --config "$OUT/mono.config" "$OUT/IxvoRia.exe" "${album[@]}"
fi
exec xvfb-run -a -s "-screen 0 1280x1024x24" mono ${MONO_OPTS:-} --config "$OUT/mono.config" "$OUT/IxvoRia.exe" "${album[@]}"
