#!/usr/bin/env bash
# STAND-IN for the Windows machine that NetSetUp runs on, and its start: it gives the program
# what a Windows machine always has, then starts NetSetUp.exe under Mono.
#   drive C:        the program starts in C:\Windows\System32, /Windows/System32, where C: is
#                   linked to /, so C:\Program Files is /Program Files and C:\Windows\Temp is
#                   /Windows/Temp (starting in / would make CurDir & "\file" a UNC path)
#   paths           MONO_IOMAP=all lets paths written with backslashes work; winpaths.c, loaded
#                   with LD_PRELOAD, does the same for File.Exists and Directory.Exists
#   registry        HKCU\SOFTWARE\Microsoft\Windows\CurrentVersion, kept by Mono under $HOME
#   desktop         $HOME/Desktop
#   display         xvfb-run where there is no display
# Usage: stubs/windows.sh path/to/NetSetUp.exe   (a netsetup.ini beside it)
set -e
exe=$(readlink -f "$1")
mkdir -p /Windows/Temp /Windows/System32 "$HOME/Desktop" "$HOME/.mono/registry/CurrentUser/software/microsoft/windows/currentversion"
shim="${TMPDIR:-/tmp}/netsetup-winpaths.so"
src="$(dirname "$(readlink -f "$0")")/winpaths.c"
[ "$shim" -nt "$src" ] || gcc -shared -fPIC -O2 -o "$shim" "$src" -ldl
export MONO_IOMAP=all LD_PRELOAD="$shim"
ln -sfn / /Windows/System32/C:
cd /Windows/System32
if [ -n "${DISPLAY:-}" ]; then
  exec mono "$exe"
else
  exec xvfb-run -a mono "$exe"
fi
