#!/usr/bin/env bash
# Starts the program built by test.sh, with the stand-ins in stubs/ in place; arguments (such as
# AutoRun) are passed on.
here=$(cd "$(dirname "$0")" && pwd)
export LANG=ja_JP.UTF-8 MONO_IOMAP=all
export LD_LIBRARY_PATH="$here/stubs${LD_LIBRARY_PATH:+:$LD_LIBRARY_PATH}" PATH="$here/stubs:$PATH"
exec mono "$here/src/bin/Debug/net48/ORCA_PTByomei_Nyugaikbn_Clear.exe" "$@"
