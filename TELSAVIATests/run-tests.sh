#!/usr/bin/env bash
# Builds the product, the stand-ins and the tests, then runs the tests under Xvfb.
# Needs: the .NET SDK, Mono, Xvfb, socat and gcc (.ci/run installs them). Run as root (the test
# keypad's port is /dev/ttyS_COM9).
set -e
cd "$(dirname "$0")/.."
dotnet build TELSAVIA.sln -nologo -v q
gcc -shared -fPIC -o bin/ptyioctl.so stubs/Keypad/ptyioctl.c -ldl
export MONO_IOMAP=all LD_PRELOAD="$PWD/bin/ptyioctl.so"
xvfb-run -a -s "-screen 0 1280x1024x24" mono bin/xunit.console.exe bin/TELSAVIATests.dll -noappdomain -parallel none -xml bin/TestResults.xml "$@"
