# Sourced by test.sh and start.sh: builds the native stand-ins (each stubs/<name>/build.sh) and
# sets the environment Mono needs to find them and to read the code's Windows-style paths.
_stubs="$(cd "$(dirname "${BASH_SOURCE[0]}")" && pwd)"
for _b in "$_stubs"/*/build.sh; do
  [ -f "$_b" ] && bash "$_b" >/dev/null
done
export STUBS_NATIVE="$_stubs/native-out"
export LD_LIBRARY_PATH="$STUBS_NATIVE${LD_LIBRARY_PATH:+:$LD_LIBRARY_PATH}"
export MONO_IOMAP=all
# the regional setting of the server the app runs on (Mono takes the culture from LANG; C gives no currency sign)
export LANG=en_US.UTF-8
