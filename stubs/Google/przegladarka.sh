#!/bin/sh
# Browser stand-in for tests: set BROWSER to this script and xdg-open runs it with the sign-in URL.
# It requests the URL and follows the stand-in server's redirect to the program's listener on localhost.
exec curl -s -L --max-time 30 -o /dev/null "$1"
