#!/bin/sh
# Stand-in for Media Center's shell (C:\WINDOWS\eHome\ehshell.exe), which collection starts again
# when the external player ends: it writes down its start to $STUB_LOG (default /tmp/stub.log)
# and stays open a few seconds, as the shell stays, so that collection's WaitForInputIdle finds it
# running. Put where that path is found under MONO_IOMAP=all: /WINDOWS/eHome/ehshell.exe.
echo "ehshell $*" >> "${STUB_LOG:-/tmp/stub.log}"
sleep 3
