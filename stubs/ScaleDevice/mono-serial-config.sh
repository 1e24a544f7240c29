#!/bin/sh
# Writes to $1 a Mono config that lets Mono 6.8's SerialPort open a pty (the socat pair that stands
# in for the scale's serial line), and open it again: /etc/mono/config with its MonoPosixHelper map
# turned into a block that maps set_signal (ENOTTY from TIOCMGET on a pty) and set_attributes (a pty
# keeps CS8 and no parity, so glibc's tcsetattr fails with EINVAL once the line has been set) to
# libc's abs, which hands the descriptor back as success; socat's raw,echo=0 has set the line. The
# other serial functions map to MonoPosixHelper itself, last, because Mono sends every function
# that the block does not name to the library of its last entry. Run Mono with MONO_CONFIG=$1.
entries='<dllentry dll="libc.so.6" name="set_signal" target="abs"/><dllentry dll="libc.so.6" name="set_attributes" target="abs"/>'
for n in open_serial read_serial poll_serial write_serial close_serial get_bytes_in_buffer \
         discard_buffer get_signals breakprop is_baud_rate_legal; do
  entries="$entries<dllentry dll=\"libMonoPosixHelper.so\" name=\"$n\" target=\"$n\"/>"
done
sed "s|<dllmap dll=\"MonoPosixHelper\" \(.*\) */>|<dllmap dll=\"MonoPosixHelper\" \1>$entries</dllmap>|" \
  /etc/mono/config > "$1"
grep -q 'name="set_signal"' "$1"
