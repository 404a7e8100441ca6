#!/bin/sh
# Stand-in for a web browser, which this machine lacks: xdg-open hands it the address
# (through BROWSER), and it prints that address and ends.
echo "browser: $1"
