#!/bin/bash
# Builds and starts the partner stand-in on 127.0.0.1:$2 (the program's HTTP proxy) and the FTP
# server for MEDSMART on 127.0.0.1:$3 (user medsmart, password medsmart-pass), both keeping what
# they receive under the folder $1. Prints the two process ids for the caller to stop.
set -e
HERE=$(cd "$(dirname "$0")" && pwd)
dotnet build "$HERE/PartnerStandIn.vbproj" -nologo -v q >&2
mkdir -p "$1/ftp/Stock" "$1/ftp/Item" "$1/ftp/Price" "$1/ftp/Member"
mono "$HERE/bin/Debug/PartnerStandIn.exe" "$2" "$HERE/accounts.txt" "$1" > "$1/partners.log" 2>&1 &
echo $!
/usr/bin/python3 -m pyftpdlib -i 127.0.0.1 -p "$3" -u medsmart -P medsmart-pass -w -d "$1/ftp" > "$1/ftp.log" 2>&1 &
echo $!
