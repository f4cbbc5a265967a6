#!/usr/bin/env bash
# Starts the launcher with the stand-ins in stubs/ (see the README); its arguments go to sm_startup.exe.
set -e
cd "$(dirname "$0")"
. stubs/env.sh
dotnet build -v q --nologo src
dotnet build -v q --nologo stubs/smtp
mono stubs/smtp/bin/Debug/net48/smtp_stub.exe stubs/smtp/mail &
mail_pid=$!
trap 'kill $mail_pid' EXIT
SM_MAIL_HOST=localhost mono src/bin/Debug/net48/sm_startup.exe "$@"
