#!/bin/sh
# Builds the three programs, the stand-ins of stubs/ and the tests into bin/, then runs the tests
# under Mono. Exits non-zero when the build or a test fails.
set -e
cd "$(dirname "$0")"
dotnet build tests/Tests.vbproj -nologo -clp:ErrorsOnly -m:1
export MONO_IOMAP=all LD_LIBRARY_PATH="$PWD/bin${LD_LIBRARY_PATH:+:$LD_LIBRARY_PATH}"
exec xvfb-run -a mono "${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe" bin/Tests.dll -noshadow -noappdomain -parallel none
