#!/usr/bin/env bash
# Builds the engine stand-in, the library, the phone and both test projects, then runs every test
# under Mono in a virtual X display, with settings in a folder of their own.
set -euo pipefail
cd "$(dirname "$0")"
dotnet build 002_selvorixSipSdkLibrary/tests/SipSdkLibrary.Tests.csproj
dotnet build 001_VBNetDemo/tests/VBNetDemo.Tests.vbproj
packages=$(dotnet nuget locals global-packages --list | sed 's/^global-packages: //')
export XDG_DATA_HOME=$(mktemp -d) MONO_IOMAP=all
xvfb-run -a mono "$packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" \
    002_selvorixSipSdkLibrary/tests/bin/Debug/net48/SipSdkLibrary.Tests.dll \
    001_VBNetDemo/tests/bin/Debug/net48/VBNetDemo.Tests.dll -noshadow
