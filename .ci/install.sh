#!/usr/bin/env bash
# Installs what the build and the tests need and a new machine lacks: Mono with its Windows Forms,
# libgdiplus, Xvfb. Does nothing where mono is already there.
set -e
if ! command -v mono >/dev/null || ! command -v xvfb-run >/dev/null; then
  export DEBIAN_FRONTEND=noninteractive
  apt-get update -q
  apt-get install -y -q mono-devel libmono-system-windows-forms4.0-cil libgdiplus xvfb xauth
fi
