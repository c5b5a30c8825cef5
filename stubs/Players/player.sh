#!/bin/sh
# Stand-in for the external video player that collection.StartExternalPlayer runs (the
# ExternalPlayerPath setting): it writes down the arguments it was given to $STUB_LOG (default
# /tmp/stub.log) and ends, as a player does when the user stops it.
echo "player $*" >> "${STUB_LOG:-/tmp/stub.log}"
