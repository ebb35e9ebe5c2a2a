#!/usr/bin/env bash
# Builds everything (the kernel32 stand-in, the program, the tests) and runs the tests under Mono.
# The database tests need the stand-in database: run stubs/orcadb.sh first.
set -e
cd "$(dirname "$0")"
gcc -O2 -shared -fPIC -o stubs/libkernel32.so stubs/kernel32.c
dotnet build tests/Tests.vbproj -nologo -v q
export LANG=ja_JP.UTF-8 MONO_IOMAP=all LD_LIBRARY_PATH="$PWD/stubs${LD_LIBRARY_PATH:+:$LD_LIBRARY_PATH}"
runner=$(ls "${NUGET_PACKAGES:-$HOME/.nuget/packages}"/nunit.consolerunner/3.16.3/tools/nunit3-console.exe)
run=(mono "$runner" tests/bin/Debug/net48/Tests.dll --noresult "$@")
if [ -n "$DISPLAY" ]; then "${run[@]}"; else xvfb-run -a "${run[@]}"; fi
