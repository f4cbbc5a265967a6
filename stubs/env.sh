# Sourced by the README's test and start commands: builds the stand-ins in stubs/ and points the
# program at them.
stubs=$(cd "$(dirname "${BASH_SOURCE[0]}")" && pwd)
gcc -shared -fPIC -o "$stubs/libshell32.so" "$stubs/shell32.c"
cert-sync --user "$stubs/smtp/localhost.pem" >/dev/null
export MONO_REGISTRY_PATH=$stubs/registry MONO_IOMAP=all LD_LIBRARY_PATH=$stubs${LD_LIBRARY_PATH:+:$LD_LIBRARY_PATH}
