#!/bin/sh
# Starts the program as a user would, after the installer stand-in has laid the client folder,
# the sample KB server and the registry values. Arguments go to StartApp (e.g. "5 <link>").
cd "$(dirname "$0")" || exit 1
# The booksets of other languages than the user's are hidden; a C or unset locale counts as English.
case "$LANG" in ""|C|C.*|POSIX) LANG=en_US.UTF-8 ;; esac
export MONO_IOMAP=all LANG
mono client/Bin/KB_Setup.exe > /dev/null && exec mono $KB_MONO_OPTIONS client/Bin/StartApp.exe "$@"
