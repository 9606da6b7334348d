#!/usr/bin/env bash
# Stand-in for the program's web site www.quanoro.example: a hosts entry points the name at
# this machine, and Python's plain static server serves a folder on port 80 (by default
# stubs/update-site, whose latestversion/easytunnel.txt names the newest version).
set -euo pipefail
grep -q ' www\.quanoro\.example$' /etc/hosts || echo "127.0.0.1 www.quanoro.example" >> /etc/hosts
pkill -f "http.server 80 --bind 127.0.0.1" || true
sleep 0.5
exec python3 -u -m http.server 80 --bind 127.0.0.1 --directory "${1:-$(dirname "$0")/update-site}"
