# Sourced by scripts/test.sh (and by hand before a run that prints): a print queue on this machine for
# the program's printing (System.Drawing.Printing on Mono asks CUPS for its printers).
#
#  cupsd     a scheduler of its own, config and spool in $PRINEREX_CUPS (default /var/tmp/prinerex-cups),
#            listening only on the socket $PRINEREX_CUPS/cups.sock; CUPS_SERVER is exported to it, so
#            the programs started from this shell (lpstat, mono) use it.
#  Queue     PRINEREX, the default printer: CUPS's generic PostScript printer whose device is a file, so
#            each job's PostScript (one "%%Page:" per page) lands in $PRINEREX_CUPS/salida/PRINEREX.ps,
#            overwritten by the next job. (A raw queue writes nothing to a file device.)
#  Exported  CUPS_SERVER, PRINEREX_IMPRESORA (the queue's name), PRINEREX_IMPRESION (the output file).
# Each step is skipped when it is already done or already running. Needs root (cupsd runs as root and
# the file device writes as its user lp).

prinerex_cups() {
  local datos sock i
  datos=${PRINEREX_CUPS:-/var/tmp/prinerex-cups}
  sock=$datos/cups.sock
  mkdir -p "$datos/spool/tmp" "$datos/cache" "$datos/state" "$datos/log" "$datos/ppd" "$datos/salida"
  chmod 1777 "$datos/salida"
  export CUPS_SERVER=$sock

  if ! lpstat -r 2>/dev/null | grep -q "is running"; then
    cat >"$datos/cupsd.conf" <<EOF
Listen $sock
LogLevel warn
ErrorPolicy abort-job
Browsing No
WebInterface No
DefaultAuthType None
<Location />
  Order allow,deny
  Allow all
</Location>
<Policy default>
  <Limit All>
    Order deny,allow
  </Limit>
</Policy>
EOF
    cat >"$datos/cups-files.conf" <<EOF
FileDevice Yes
ServerRoot $datos
RequestRoot $datos/spool
TempDir $datos/spool/tmp
CacheDir $datos/cache
StateDir $datos/state
ErrorLog $datos/log/error_log
AccessLog $datos/log/access_log
PageLog $datos/log/page_log
SystemGroup root
EOF
    (setsid cupsd -c "$datos/cupsd.conf" -s "$datos/cups-files.conf" >>"$datos/log/cupsd.out" 2>&1 &)
    for i in $(seq 30); do
      lpstat -r 2>/dev/null | grep -q "is running" && break
      sleep 1
    done
  fi

  if ! lpstat -p PRINEREX >/dev/null 2>&1; then
    lpadmin -p PRINEREX -E -v "file://$datos/salida/PRINEREX.ps" -m drv:///sample.drv/generic.ppd \
            -D "Prinerex (fichero)" 2>/dev/null || {
      echo "cups.sh: no se pudo crear la cola PRINEREX (ver $datos/log/error_log)" >&2; return 1; }
    lpadmin -d PRINEREX
  fi
  export PRINEREX_IMPRESORA=PRINEREX
  export PRINEREX_IMPRESION=$datos/salida/PRINEREX.ps
}

prinerex_cups
