#!/bin/sh
# Starts the program as a user would, after the installer stand-in has laid the client folder,
# the sample KB server and the registry values. Arguments go to StartApp (e.g. "5 <link>").
cd "$(dirname "$0")" || exit 1
export MONO_IOMAP=all LANG="${LANG:-en_US.UTF-8}"
mono client/Bin/KB_Setup.exe > /dev/null && exec mono client/Bin/StartApp.exe "$@"
