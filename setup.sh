#!/usr/bin/env bash
# Installs what building, testing and running NorriRio need (Debian).
set -e
packages="mono-complete xvfb xauth libgdiplus g++ libcgal-dev"
missing=""
for p in $packages; do
  dpkg -s "$p" >/dev/null 2>&1 || missing="$missing $p"
done
if [ -n "$missing" ]; then
  export DEBIAN_FRONTEND=noninteractive
  apt-get update -qq
  apt-get install -y -qq $missing
fi
