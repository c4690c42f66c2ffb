#!/usr/bin/env bash
# Starts the picture-mail program as the phone had it: the web-service stand-in with its sample
# data (port PICTUREMAIL_PORT, 8080 by default), then the program through it as its proxy, with
# the device stand-ins in place. Arguments go to the program (Compose, Inbox, SMSArrived).
set -e
cd "$(dirname "$0")/.."
port=${PICTUREMAIL_PORT:-8080}
dotnet build 002_GalveRio/src -v q -nologo >/dev/null
dotnet build stubs/PictureMailService -v q -nologo >/dev/null
mkdir -p /Temp 002_GalveRio/device/texts
mono stubs/PictureMailService/bin/Debug/net48/PictureMailService.exe "$port" stubs/PictureMailService/sample &
service=$!
trap 'kill $service' EXIT
sleep 1
export MONO_IOMAP=all DEVICE_FOLDER="$PWD/002_GalveRio/device" PATH="$PWD/stubs/DeviceStubs/shell:$PATH" http_proxy="http://127.0.0.1:$port"
mono 002_GalveRio/src/bin/Debug/net48/sysaDex.exe "$@"
