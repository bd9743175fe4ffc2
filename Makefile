# Builds the two programs and the stand-in library, runs all tests, starts each program.
export MONO_IOMAP := all
export LD_LIBRARY_PATH := $(CURDIR)/stubs/build$(if $(LD_LIBRARY_PATH),:$(LD_LIBRARY_PATH))
SHEETS ?= $(CURDIR)/stubs/sheets
LIB := stubs/build/libOMRAPI.so
OUT := bin/Debug/net48

.PHONY: test run-omrapi run-project1

$(LIB): stubs/OMRAPI.c
	mkdir -p $(@D)
	gcc -shared -fPIC -O2 -o $@ $<

test: $(LIB)
	xvfb-run -a dotnet test tests/Samples.Tests.vbproj

run-omrapi: $(LIB)
	dotnet build 002_OMRAPISample/src/OMRAPISample.vbproj
	SHEET_HOPPER=$(SHEETS) mono 002_OMRAPISample/src/$(OUT)/OMRAPISample.exe

run-project1:
	dotnet build 001_Project1/src/Project1.vbproj
	SHEET_HOPPER=$(SHEETS) mono 001_Project1/src/$(OUT)/Project1.exe
