#!/usr/bin/env bash
# Builds, tests and starts the three parts with their stand-ins from stubs/ (see README.md).
#   ./run.sh build                 build everything (stand-in libraries with gcc, projects with dotnet)
#   ./run.sh test [xunit options]  build, start the SQL Server stand-in, run every test under Mono
#   ./run.sh nyugta                start actual_nyugta with the stand-ins
#   ./run.sh alt-example           start the alt library's example
#   ./run.sh vbalt-example CONN Q  print query Q's rows through vb_alt
set -euo pipefail
root=$(cd "$(dirname "$0")" && pwd)
lib="$root/stubs/lib"
export LD_LIBRARY_PATH="$lib${LD_LIBRARY_PATH:+:$LD_LIBRARY_PATH}"
export MONO_IOMAP=all
# Mono draws visual-style parts (ComboBoxRenderer in BCDateTimePicker) only with its GTK theme.
export MONO_VISUAL_STYLES=gtkplus
export SERVER=${NYUGTA_SERVER:-localhost}

build() {
  mkdir -p "$lib"
  gcc -shared -fPIC -O2 -Wall -o "$lib/libwin32stub.so" "$root/stubs/win32/win32.c"
  for name in kernel32 user32 advapi32 IMAGEHLP.DLL; do ln -sf libwin32stub.so "$lib/lib$name.so"; done
  gcc -shared -fPIC -O2 -Wall -pthread -o "$lib/libmicraecoopenedplu_ex.so" "$root/stubs/micra/micra.c"
  dotnet build -nologo -v q "$root/all.slnx"
}

# Runs a program with a display: the current one, or Xvfb when there is none.
with_display() {
  if [ -n "${DISPLAY:-}" ]; then "$@"; else xvfb-run -a -s "-screen 0 1280x1024x24" "$@"; fi
}

case "${1:-}" in
  build) build ;;
  test)
    shift
    build
    data=$(mktemp -d /tmp/sqlserver-test.XXXXXX)
    SQLSERVER_DATA="$data/db" "$root/stubs/sqlserver/start.sh"
    trap 'kill $(cat "$data/db.pid") 2>/dev/null || true' EXIT
    mkdir -p "$root/tests/out"
    dlls=()
    for p in "$root"/tests/*/; do
      name=$(basename "$p"); dll=$(ls "$p"bin/Debug/net48/"$name".dll 2>/dev/null || true)
      [ -n "$dll" ] && dlls+=("$dll")
    done
    packages=$(dotnet nuget locals global-packages --list | sed 's/^global-packages: //')
    runner="${packages%/}/xunit.runner.console/2.9.3/tools/net472"
    LANG=hu_HU.UTF-8 with_display timeout 900 mono "$runner/xunit.console.exe" "${dlls[@]}" -parallel none -noshadow \
      -xml "$root/tests/out/results.xml" "$@" | tee "$root/tests/out/console.txt"
    ;;
  nyugta)
    build
    "$root/stubs/sqlserver/start.sh"
    bin="$root/001_actualnyugta/src/bin/Debug/net48"
    cp "$root/stubs/micra/KOMENT.TXT" "$bin/"
    : > "$bin/micra_actions.txt"
    echo "register actions: echo 'scan 5991234000011' >> $bin/micra_actions.txt (see README.md)"
    cd "$bin" && LANG=hu_HU.UTF-8 with_display mono actual_nyugta.exe "DEBUG${NYUGTA_SWITCHES:+,$NYUGTA_SWITCHES},#$SERVER"
    ;;
  alt-example)
    build
    cd "$root/002_alt/example/bin/Debug/net48" && LANG=hu_HU.UTF-8 with_display mono alt_example.exe
    ;;
  vbalt-example)
    build
    shift
    mono "$root/003_vbalt/example/bin/Debug/net48/vbalt_example.exe" "$@"
    ;;
  *) sed -n '2,8p' "$0"; exit 2 ;;
esac
