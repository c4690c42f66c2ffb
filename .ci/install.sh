#!/usr/bin/env bash
# Installs what the build and the tests need and a new machine lacks: Mono with its Windows Forms,
# libgdiplus, Xvfb, and a C compiler for the native device stand-in. Does nothing where they are
# there already.
set -e
if ! command -v mono >/dev/null || ! command -v xvfb-run >/dev/null || ! command -v cc >/dev/null; then
  export DEBIAN_FRONTEND=noninteractive
  apt-get update -q
  apt-get install -y -q mono-devel libmono-system-windows-forms4.0-cil libgdiplus xvfb xauth gcc
fi
