#!/bin/sh
# Stand-in for the programs that the QuickLaunch plug-in (009_CydaLor) starts before, with and
# after a game: it appends the time, its own file name and each argument in [ ] to logargs.log
# beside it, one line a call.
{ printf '%s %s' "$(date +%H:%M:%S)" "$(basename "$0")"; for a; do printf ' [%s]' "$a"; done; echo; } >> "$(dirname "$0")/logargs.log"
