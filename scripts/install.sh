#!/usr/bin/env bash
# Installs what a clean machine (with only the .NET SDK) lacks: Mono, the FastCGI host, nginx and MariaDB.
set -e
need=""
command -v mono >/dev/null || need="$need mono-complete"
command -v fastcgi-mono-server4 >/dev/null || need="$need mono-fastcgi-server4"
command -v nginx >/dev/null || need="$need nginx-light"
command -v mariadbd >/dev/null || [ -x /usr/sbin/mariadbd ] || need="$need mariadb-server"
[ -f /usr/lib/python3/dist-packages/aiosmtpd/__init__.py ] || need="$need python3-aiosmtpd"  # mail server for the tests
if [ -n "$need" ]; then
  export DEBIAN_FRONTEND=noninteractive
  apt-get update -q
  apt-get install -y -q $need
fi
