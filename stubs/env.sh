# Sourced by start.sh and tests/run.sh: what SynchroClient needs around it on this machine.
# - the FTP server (Debian's pyftpdlib) on 127.0.0.1:21, user synchro, password synchro, folder run/ftp,
#   unless this checkout's already runs (another one on port 21 is an error);
# - an X display: without DISPLAY, Xvfb :99 with a tray (trayer);
# - stubs/ on PATH (netsh), MONO_IOMAP=all for the code's backslash paths, the ja-JP culture.
RUN=$ROOT/run
mkdir -p "$RUN/ftp/send" "$RUN/ftp/rcv/backup"
if [ -f "$RUN/ftp.pid" ] && kill -0 "$(cat "$RUN/ftp.pid")" 2> /dev/null; then
  :  # this checkout's server runs
elif (exec 3<>/dev/tcp/127.0.0.1/21) 2> /dev/null; then
  echo "stubs/env.sh: another FTP server holds 127.0.0.1:21; stop it first" >&2
  return 1
else
  /usr/bin/python3 -m pyftpdlib -i 127.0.0.1 -p 21 -u synchro -P synchro -d "$RUN/ftp" -w > "$RUN/ftp.log" 2>&1 &
  echo $! > "$RUN/ftp.pid"
  for i in 1 2 3 4 5 6 7 8 9 10; do (exec 3<>/dev/tcp/127.0.0.1/21) 2> /dev/null && break; sleep 0.5; done
fi
if [ -z "$DISPLAY" ]; then
  export DISPLAY=:99
  if ! xdpyinfo > /dev/null 2>&1; then
    Xvfb :99 -screen 0 1024x768x24 > /dev/null 2>&1 &
    sleep 2
    trayer --edge bottom --align right --widthtype pixel --width 64 > /dev/null 2>&1 &
  fi
fi
export PATH=$ROOT/stubs:$PATH MONO_IOMAP=all LANG=ja_JP.UTF-8
