# `make` builds everything; `make test` builds it and runs the tests under Xvfb.
NUGET_PACKAGES ?= $(HOME)/.nuget/packages
RUNNER = $(NUGET_PACKAGES)/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe
STUBS = stubs/libKriging.so stubs/libContour.so

build: $(STUBS)
	dotnet build tests
	dotnet build example

# -noshadow: a shadow copy of the assemblies would leave the stubs' libraries behind.
test: build
	xvfb-run -a mono $(RUNNER) tests/bin/Debug/net48/ContourPlotControl.Tests.dll -parallel none -noshadow

stubs/lib%.so: stubs/%.c
	gcc -shared -fPIC -O2 -Wall -o $@ $< -lm -lpthread

.PHONY: build test
