#!/bin/bash
# Stand-in printer (a device that cannot be had here): Debian's CUPS with cups-pdf as the default
# queue "PDF", which writes each print job as a PDF under ~/PDF. Run as root.
# Usage: stubs/printer.sh start | stop
PIDFILE=/tmp/ld0904-cupsd.pid
running() { lpstat -r 2>/dev/null | grep -q "is running"; }
case "$1" in
start)
  if ! running; then
    cupsd -f &
    echo $! > "$PIDFILE"
    for i in $(seq 50); do running && break; sleep 0.2; done
  fi
  lpadmin -p PDF -v cups-pdf:/ -m lsb/usr/cups-pdf/CUPS-PDF_opt.ppd -E -o PageSize=A4 && lpadmin -d PDF ;;
stop)
  [ -f "$PIDFILE" ] && kill "$(cat "$PIDFILE")" ;;
*) echo "usage: $0 start|stop" >&2; exit 2 ;;
esac
