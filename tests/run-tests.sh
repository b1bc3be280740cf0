#!/usr/bin/env bash
# Builds the program and its tests, then runs the xunit tests under Mono in a virtual X display
# and prints a closing line "xunit: N passed, N failed, N skipped".
set -u
cd "$(dirname "$0")"
dotnet build -c Release -nologo -v q -clp:ErrorsOnly || exit 1
OUT=bin/Release/net48
cp /etc/mono/config $OUT/mono.config
if [ -f $OUT/libwinshim.so ]; then   # send gdiplus to the interposer (../stubs/native)
  sed -i "s|<dllmap dll=\"gdiplus\" target=\"libgdiplus.so.0\" os=\"!windows\"/>|<dllmap dll=\"gdiplus\" target=\"$PWD/$OUT/libwinshim.so\" os=\"!windows\"/>|" $OUT/mono.config
  # printers: Mono's System.Drawing asks libcups.so.2 for them; a link to the stand-in answers
  mkdir -p $OUT/cups && ln -sf ../libwinshim.so $OUT/cups/libcups.so.2
  export LD_LIBRARY_PATH=$PWD/$OUT/cups${LD_LIBRARY_PATH:+:$LD_LIBRARY_PATH}
fi
RUNNER=$(ls ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe)
export MONO_HELP_VIEWER=/bin/true MONO_IOMAP=all LANG=ja_JP.UTF-8 LC_ALL=ja_JP.UTF-8
export PATH="$PWD/../stubs/host:$PATH"   # URLs go to the xdg-open stand-in, never to a browser
export HOME=$PWD/$OUT/home; mkdir -p "$HOME"
# Mono 6.8 can abort in its finalizer thread (a double free in mono_free_method, seen once in CI) and then
# hang in its crash reporter: a runner that dies without writing its results runs once more.
for try in 1 2; do
  rm -f $OUT/results.xml
  timeout -k 10 600 xvfb-run -a -s "-screen 0 1280x1024x24" \
    mono --config $OUT/mono.config "$RUNNER" $OUT/tests.dll -noshadow -parallel none -xml $OUT/results.xml
  rc=$?
  [ -s $OUT/results.xml ] && break
  echo "xunit runner died (exit $rc)"
done
if [ ! -s $OUT/results.xml ]; then echo "xunit: 0 passed, 1 failed (runner died, exit $rc)"; exit 1; fi
a=$(grep -o '<assembly [^>]*>' $OUT/results.xml | head -1)
get() { echo "$a" | sed -n "s/.* $1=\"\([0-9]*\)\".*/\1/p"; }
p=$(get passed); f=$(get failed); s=$(get skipped); e=$(get errors)
echo "xunit: $p passed, $((f + e)) failed, $s skipped"
[ "$rc" -eq 0 ] && [ "$((f + e))" -eq 0 ]
