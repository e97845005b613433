#!/bin/sh
# Stand-in for the site PC's own RestartServer.bat in C:\Program Files\Fabrikam Sensors: it only records, in
# scripts-ran.txt in its working folder, that it ran and with which arguments.
echo "RestartServer.bat $*" >> scripts-ran.txt
