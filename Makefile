# Builds both programs and the stand-ins in stubs/, runs the tests, and starts each program
# (see README.md).

# The stand-in for SGP4Wrapper.dll, and Japan time under the Windows zone id the programs use.
export LD_LIBRARY_PATH := $(CURDIR)/stubs
export TZDIR := $(CURDIR)/stubs/zoneinfo
export TZ := Tokyo Standard Time

# The transceiver's stand-in on COM5 in the program's folder, and RTS on its pseudo-terminal.
MODEMLINES := LD_PRELOAD=$(CURDIR)/stubs/libmodemlines.so
START = cd $(dir $(1)) && { $(CURDIR)/stubs/radio COM5 & $(MODEMLINES) mono $(notdir $(1)); kill $$!; }

test: stubs
	$(MODEMLINES) xvfb-run -a dotnet test tests

tracker: stubs
	dotnet build 001_SGP4Wrapp/src
	$(call START,001_SGP4Wrapp/src/bin/Debug/net48/SGP4Wrapp.exe)

satellite: stubs
	dotnet build 002_ISSSatellite/src
	$(call START,002_ISSSatellite/src/bin/Debug/net48/ISSSatellite.exe)

stubs: stubs/libSGP4Wrapper.so stubs/libmodemlines.so stubs/radio

stubs/libSGP4Wrapper.so: stubs/SGP4Wrapper.c
	cc -shared -fPIC -O2 -o $@ $< -lm

stubs/libmodemlines.so: stubs/modemlines.c
	cc -shared -fPIC -O2 -o $@ $< -ldl

stubs/radio: stubs/radio.c
	cc -O2 -o $@ $<

.PHONY: test tracker satellite stubs
