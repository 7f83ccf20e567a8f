# make test: builds the stand-ins, both parts and the tests, and runs every test under Xvfb with openbox.
# make run: starts telvaTo (under Xvfb with openbox when there is no display).
XVFB = xvfb-run -a -s "-screen 0 1280x1024x24" sh -c
export LD_LIBRARY_PATH := $(CURDIR)/stubs:$(LD_LIBRARY_PATH)

test:
	$(MAKE) -C stubs
	dotnet build tests/telvaTo.Tests.vbproj
	$(XVFB) 'openbox & sleep 1; dotnet test tests/telvaTo.Tests.vbproj --no-build --logger "console;verbosity=normal"'

run:
	$(MAKE) -C stubs
	dotnet build telvaTo/src/telvaTo.vbproj
	if [ -n "$$DISPLAY" ]; then mono telvaTo/src/bin/Debug/net48/telvaTo.exe; \
	else $(XVFB) 'openbox & sleep 1; mono telvaTo/src/bin/Debug/net48/telvaTo.exe'; fi

.PHONY: test run
