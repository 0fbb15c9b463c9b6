#!/bin/bash
# Builds the program, starts the stand-ins (stubs/start.sh) and starts the program in the X display
# of $DISPLAY (or under xvfb-run when there is none). Login: operator 1, password 123.
cd "$(dirname "$0")"
dotnet build Integracao.slnx -nologo -v q >/dev/null || exit 1
bash stubs/start.sh || exit 1
export PATH="$PWD/stubs/windows:$PATH" LANG=pt_BR.UTF-8 MONO_IOMAP=all
cd 003_Integracao/src/bin/Debug/net48
if [ -n "${DISPLAY:-}" ]; then exec mono Integracao.exe "$@"; else exec xvfb-run -a mono Integracao.exe "$@"; fi
