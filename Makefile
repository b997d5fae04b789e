# make test: builds the library's stand-in, the program and the tests, and runs the tests.
# make run: starts the program in work/, with the stand-in CSD and the stamping service's files.
NUGET_PACKAGES ?= $(HOME)/.nuget/packages
LIB = stubs/VirtualXML_1072.dll

$(LIB): stubs/virtualxml.c
	gcc -shared -fPIC -O2 -Wall -o $@ $< -lcrypto

test: $(LIB)
	dotnet build tests/tests.vbproj
	xvfb-run -a mono $(NUGET_PACKAGES)/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe tests/bin/Debug/net48/tests.dll -noshadow

run: $(LIB)
	dotnet build src/cfdi33VBNET.vbproj
	mkdir -p work
	cp stubs/*.cer stubs/*.key work/
	cd work && VIRTUALXML_PAC_DIR=. mono ../src/bin/Debug/net48/cfdi33VBNET.exe

.PHONY: test run
