#!/usr/bin/env bash
# Stand-ins for what this machine lacks (see README), one a call:
#   standins.sh printer [QUEUE]  the printer, a device: a CUPS queue (default PDF) that writes each
#                                printed page as a PDF into $PDF_OUT (default /var/spool/cups-pdf/out)
#   standins.sh velritec         VelriTec, the main program this monitor serves, a host program: a
#                                plain process of that name, running until it is stopped
set -e
case "$1" in
printer)
  queue=${2:-PDF}
  out=${PDF_OUT:-/var/spool/cups-pdf/out}
  mkdir -p "$out"
  sed -i -e "s|^#*Out .*|Out $out|" -e "s|^#*Label .*|Label 1|" /etc/cups/cups-pdf.conf
  if ! lpstat -r | grep -q 'is running'; then
    cupsd
    until lpstat -r | grep -q 'is running'; do sleep 0.2; done
  fi
  lpadmin -p "$queue" -E -v cups-pdf:/ -P /usr/share/ppd/cups-pdf/CUPS-PDF_noopt.ppd
  ;;
velritec)
  # Mono names a process after its executable file, so a copy of sleep named VelriTec does.
  dir=$(mktemp -d)
  cp "$(command -v sleep)" "$dir/VelriTec"
  exec "$dir/VelriTec" infinity
  ;;
*)
  echo "usage: $0 printer [QUEUE] | velritec" >&2
  exit 2
  ;;
esac
