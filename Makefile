# Builds both programs, runs the tests, and starts each program (see README.md).

test:
	xvfb-run -a dotnet test tests

tracker:
	dotnet build 001_SGP4Wrapp/src
	mono 001_SGP4Wrapp/src/bin/Debug/net48/SGP4Wrapp.exe

satellite:
	dotnet build 002_ISSSatellite/src
	mono 002_ISSSatellite/src/bin/Debug/net48/ISSSatellite.exe

.PHONY: test tracker satellite
