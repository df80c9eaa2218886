#!/usr/bin/env bash
# Builds the program and starts it from its launcher, which starts the shell's window, with the display it finds or under Xvfb.
# Arguments are passed on (for example --commands FILE).
cd "$(dirname "$0")"
export MONO_IOMAP=all
dotnet build Expert.slnx -nologo -clp:ErrorsOnly -v q || exit 1
if [ -z "${DISPLAY:-}" ]; then
    exec xvfb-run -a mono bin/ExpertLauncher.exe "$@"
fi
exec mono bin/ExpertLauncher.exe "$@"
