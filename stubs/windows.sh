#!/usr/bin/env bash
# STAND-IN for the Windows machine that NetSetUp runs on, and its start: it gives the program
# what a Windows machine always has, then starts NetSetUp.exe under Mono.
#   drive C:        /C: is linked to / and the program starts in /, so C:\Program Files is
#                   /Program Files and C:\Windows\Temp is /Windows/Temp
#   paths           MONO_IOMAP=all lets paths written with backslashes work; winpaths.c, loaded
#                   with LD_PRELOAD, does the same for File.Exists and Directory.Exists
#   registry        HKCU\SOFTWARE\Microsoft\Windows\CurrentVersion, kept by Mono under $HOME
#   desktop         $HOME/Desktop
#   display         xvfb-run where there is no display
# Usage: stubs/windows.sh path/to/NetSetUp.exe   (a netsetup.ini beside it)
set -e
exe=$(readlink -f "$1")
ln -sfn / /C:
mkdir -p /Windows/Temp "$HOME/Desktop" "$HOME/.mono/registry/CurrentUser/software/microsoft/windows/currentversion"
shim="${TMPDIR:-/tmp}/netsetup-winpaths.so"
src="$(dirname "$(readlink -f "$0")")/winpaths.c"
[ "$shim" -nt "$src" ] || gcc -shared -fPIC -O2 -o "$shim" "$src" -ldl
export MONO_IOMAP=all LD_PRELOAD="$shim"
cd /
if [ -n "${DISPLAY:-}" ]; then
  exec mono "$exe"
else
  exec xvfb-run -a mono "$exe"
fi
