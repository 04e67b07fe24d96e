#!/bin/sh
# Starts the stand-in for the PCDLRN measuring program as a process named PCDLRN: Mono names a
# process after its executable file, so a copy of the mono binary named PCDLRN runs PCDLRN.exe.
# Event lines are read from standard input; its end ends the host. Argument: the folder of the
# built PCDLRN.exe (default: the Debug build).
dir="${1:-$(dirname "$0")/PCDLRN/bin/Debug/net48}"
cp -f "$(command -v mono)" "$dir/PCDLRN"
exec "$dir/PCDLRN" "$dir/PCDLRN.exe"
