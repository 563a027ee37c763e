#!/usr/bin/env bash
# Installs from Debian's packages what the build, the start and the tests need; does nothing when all are there.
set -euo pipefail
packages="mono-devel libgdiplus mono-fastcgi-server4 nginx-light mariadb-server gss-ntlmssp"
if ! dpkg -s $packages >/dev/null 2>&1; then
    apt-get update
    DEBIAN_FRONTEND=noninteractive apt-get install -y --no-install-recommends $packages
fi
