# Builds and starts the program, or builds and runs its tests, under Mono. The INI calls go to the
# stand-in for kernel32 in stubs/, which Mono finds on LD_LIBRARY_PATH.
NUGET_PACKAGES ?= $(HOME)/.nuget/packages
WITH_STUBS = LD_LIBRARY_PATH=$(CURDIR)/stubs:$$LD_LIBRARY_PATH

run: stubs/libkernel32.so
	dotnet build src
	$(WITH_STUBS) mono src/bin/Debug/net48/FordAsBuiltTool.exe

test: stubs/libkernel32.so
	dotnet build tests
	$(WITH_STUBS) xvfb-run -a mono $(NUGET_PACKAGES)/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe tests/bin/Debug/net48/FordAsBuiltTool.Tests.dll -parallel none -noshadow

stubs/libkernel32.so: stubs/kernel32.c
	gcc -shared -fPIC -O2 -o $@ $<

.PHONY: run test
