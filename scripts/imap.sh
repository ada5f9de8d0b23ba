# Sourced by scripts/test.sh (and by hand before a run that reads mail): an IMAP server on this machine
# for the e-mailed photos (FotosTecnicos_Dorvarix, src/EmailImap.vb), whose server and account are the
# company parameters FOTOSSERV, FOTOSCTA and FOTOSCLA of db/empresa.sql.
#
#  Dovecot   Debian's dovecot-imapd on 127.0.0.1:${PRINEREX_IMAP_PUERTO:-1143}, without TLS, with a config
#            of its own in $PRINEREX_IMAP_DIR (default: the folder of the databases, $PRINEREX_DB, with
#            ".imap" after it): dovecot.conf, dovecot.log, the mailboxes in correo/<account>/Maildir.
#  Account   "fotos", password "clave".
#  Exported  PRINEREX_IMAP=127.0.0.1:<port> and PRINEREX_IMAP_DIR.
# Skipped when something already listens on the port. Needs root.

prinerex_imap() {
  local datos puerto i
  datos=${PRINEREX_IMAP_DIR:-${PRINEREX_DB:-/var/tmp/prinerex-db}.imap}
  puerto=${PRINEREX_IMAP_PUERTO:-1143}
  mkdir -p "$datos/correo" "$datos/run" "$datos/estado"
  chown dovecot:dovecot "$datos/correo"
  echo "fotos:{PLAIN}clave" >"$datos/usuarios"
  if ! (exec 3<>/dev/tcp/127.0.0.1/"$puerto") 2>/dev/null; then
    cat >"$datos/dovecot.conf" <<EOF
protocols = imap
listen = 127.0.0.1
base_dir = $datos/run
state_dir = $datos/estado
log_path = $datos/dovecot.log
ssl = no
disable_plaintext_auth = no
auth_mechanisms = plain login
first_valid_uid = 1
mail_location = maildir:~/Maildir
passdb {
  driver = passwd-file
  args = scheme=PLAIN username_format=%u $datos/usuarios
}
userdb {
  driver = static
  args = uid=dovecot gid=dovecot home=$datos/correo/%u
}
service imap-login {
  inet_listener imap {
    address = 127.0.0.1
    port = $puerto
  }
  inet_listener imaps {
    port = 0
  }
}
EOF
    (setsid dovecot -F -c "$datos/dovecot.conf" >>"$datos/dovecot.out" 2>&1 &)
    for i in $(seq 30); do
      (exec 3<>/dev/tcp/127.0.0.1/"$puerto") 2>/dev/null && break
      sleep 1
    done
  fi
  export PRINEREX_IMAP=127.0.0.1:$puerto PRINEREX_IMAP_DIR=$datos
}

prinerex_imap
