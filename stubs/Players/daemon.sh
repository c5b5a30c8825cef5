#!/bin/sh
# Stand-in for the virtual drive program that collection.MountISOFile runs (the D-Tools setting):
# it writes down each command, "-unmount 0" and then "-mount 0,<file>", to $STUB_LOG (default
# /tmp/stub.log) instead of mounting a disc image.
echo "daemon $*" >> "${STUB_LOG:-/tmp/stub.log}"
