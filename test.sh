#!/bin/sh
# Builds everything, then runs every part's NUnit tests under Mono and Xvfb; exits non-zero when
# one fails. The tests get a HOME and a Mono registry of their own, so the user's stay untouched.
set -e
cd "$(dirname "$0")"
./build.sh
packages=$(dotnet nuget locals global-packages --list | sed 's/^global-packages: //')
runner="$packages/nunit.consolerunner/3.16.3/tools/nunit3-console.exe"
HOME=$(mktemp -d)
export HOME MONO_REGISTRY_PATH="$HOME/registry"
export LD_LIBRARY_PATH="$PWD/stubs/native${LD_LIBRARY_PATH:+:$LD_LIBRARY_PATH}"
mkdir -p "$HOME/Desktop"
xvfb-run -a mono "$runner" --noresult --agents=1 00*/tests/bin/Debug/*.Tests.dll
