# Builds both programs and the stand-ins in stubs/, runs the tests, and starts each program
# (see README.md).

# The stand-in for SGP4Wrapper.dll, and Japan time under the Windows zone id the programs use.
export LD_LIBRARY_PATH := $(CURDIR)/stubs
export TZDIR := $(CURDIR)/stubs/zoneinfo
export TZ := Tokyo Standard Time

test: stubs
	xvfb-run -a dotnet test tests

tracker: stubs
	dotnet build 001_SGP4Wrapp/src
	mono 001_SGP4Wrapp/src/bin/Debug/net48/SGP4Wrapp.exe

satellite: stubs
	dotnet build 002_ISSSatellite/src
	mono 002_ISSSatellite/src/bin/Debug/net48/ISSSatellite.exe

stubs: stubs/libSGP4Wrapper.so

stubs/libSGP4Wrapper.so: stubs/SGP4Wrapper.c
	cc -shared -fPIC -O2 -o $@ $< -lm

.PHONY: test tracker satellite stubs
