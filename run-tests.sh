#!/usr/bin/env bash
# Builds both programs, the stand-ins and the tests, starts the database and the FTP server, then runs every test
# under Mono's NUnit console runner (under Xvfb when there is no display). Extra arguments go to
# the runner, e.g. --where "class == ViewerTests".
set -euo pipefail
cd "$(dirname "$0")"
dotnet build tests/wArhiva5.Tests/wArhiva5.Tests.vbproj -nologo -v q -clp:ErrorsOnly
bash 002_wArhiva5/db/start.sh
bash 002_wArhiva5/ftp/start.sh
export MONO_IOMAP=all
packages=$(dotnet nuget locals global-packages --list | sed 's/^global-packages: //')
runner="$packages/nunit.consolerunner/3.16.3/tools/nunit3-console.exe"
# A home folder of the run's own: Mono's file dialog keeps its last folder there, and one that no
# longer exists leaves the dialog unable to open any file.
home=$(mktemp -d)
trap 'rm -rf "$home"' EXIT
run=(env HOME="$home" mono "$runner" tests/wArhiva5.Tests/bin/Debug/wArhiva5.Tests.dll --noresult "$@")
if [ -z "${DISPLAY:-}" ]; then run=(xvfb-run -a -s "-screen 0 1280x1024x24" "${run[@]}"); fi
"${run[@]}"
