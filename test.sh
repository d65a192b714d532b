#!/usr/bin/env bash
# Builds every project and runs every test suite.
set -euo pipefail
cd "$(dirname "$0")"
dotnet test 001_ANSI2UTF802/tests
dotnet build 002_TimeSlides/tests
dotnet build 002_TimeSlides/MainFormStart
# Windows Forms wants one thread: the tests run one at a time, under Mono, on a virtual display;
# a test left waiting on a window is stopped after ten minutes.
MONO_IOMAP=all timeout -k 10 600 xvfb-run -a mono "${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" \
  002_TimeSlides/tests/bin/Debug/net48/TimeSlides.Tests.dll -parallel none -noshadow
