# Sourced by the README's test and start commands: builds the stand-ins in stubs/ and points the
# program at them.
stubs=$(cd "$(dirname "${BASH_SOURCE[0]}")" && pwd)
cert-sync --user "$stubs/smtp/localhost.pem" >/dev/null
export MONO_REGISTRY_PATH=$stubs/registry MONO_IOMAP=all
