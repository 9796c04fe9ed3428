#!/usr/bin/env bash
# Starts the program (needs a display; under CI use xvfb-run -a ./run.sh).
cd "$(dirname "$0")"
MONO_IOMAP=all exec mono 005_HDDataConverter/src/bin/Debug/net48/HDDataConverter.exe "$@"
