#!/bin/sh
# Stand-in for the Xpadder controller-mapping program that the Xpadder plug-in (013_CydaLor)
# starts: profile files then /M load those profiles, /C closes it, one profile alone opens it in
# its editor. It appends the time and each argument in [ ] to calls.log beside it, one line a call.
{ printf '%s' "$(date +%H:%M:%S)"; for a; do printf ' [%s]' "$a"; done; echo; } >> "$(dirname "$0")/calls.log"
