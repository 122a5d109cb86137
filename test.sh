#!/bin/sh
# Builds everything and runs the tests under Xvfb, with a HOME (and so a Mono registry) of the
# test run's own; MONO_IOMAP lets the program's "\" paths work, and the stand-ins of system
# commands in stubs/path come first on PATH.
set -e
here=$(cd "$(dirname "$0")" && pwd)
export NUGET_PACKAGES="${NUGET_PACKAGES:-$HOME/.nuget/packages}" DOTNET_CLI_HOME="${DOTNET_CLI_HOME:-$HOME}"
export HOME="$(mktemp -d)" MONO_IOMAP=all PATH="$here/stubs/path:$PATH"
trap 'rm -rf "$HOME"' EXIT
xvfb-run -a dotnet test "$here/tests/MilestoneArchiver.Tests" "$@"
