# Builds and starts the program, or builds and runs its tests, under Mono.
NUGET_PACKAGES ?= $(HOME)/.nuget/packages

run:
	dotnet build src
	mono src/bin/Debug/net48/FordAsBuiltTool.exe

test:
	dotnet build tests
	xvfb-run -a mono $(NUGET_PACKAGES)/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe tests/bin/Debug/net48/FordAsBuiltTool.Tests.dll -parallel none -noshadow

.PHONY: run test
