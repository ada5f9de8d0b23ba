# Sourced by scripts/test.sh (and by hand before a run that sends or fetches files): an FTP server on
# this machine for the program's FTP steps (FtpBraletro.vb through the stand-in stubs/WinInet, which
# sends every connection to the server that PRINEREX_FTP names, never to the host the code names).
#
#  vsftpd    on 127.0.0.1:${PRINEREX_FTP_PUERTO:-2121} (passive ports 30000-30100 on 127.0.0.1), with a config
#            file of its own in $PRINEREX_FTP_DIR (default /var/tmp/prinerex-ftp): vsftpd.conf, vsftpd.log.
#  Account   the one the program's transfer steps log in with (FR_MANT.Procesa_Traspaso.vb Procesa_Traspaso through
#            Envia_1_Fichero_ftp / Recibe_1_Fichero_ftp): user "user@transfer.example", password
#            "FTP_PASSWORD", a local user of this machine made for it (shell /bin/sh: vsftpd's PAM wants
#            one listed in /etc/shells), chrooted in $PRINEREX_FTP_DIR/raiz, writing in its folders.
#  Folders   raiz/html/ficheros/zclientes (the transfer steps' remote folder) and raiz/datos; the update
#            server's (below), with raiz/varios/servact7.bat and the shipped company's raiz/jalmera/archivos/EMP1.
#  Exported  PRINEREX_FTP=127.0.0.1:<port> (read by stubs/WinInet) and PRINEREX_FTP_DIR.
# Each step is skipped when it is already done or already running. Needs root.

prinerex_ftp() {
  local datos puerto usuario i
  datos=${PRINEREX_FTP_DIR:-/var/tmp/prinerex-ftp}
  puerto=${PRINEREX_FTP_PUERTO:-2121}
  usuario=user@transfer.example
  mkdir -p "$datos/raiz/html/ficheros/zclientes" "$datos/raiz/datos" "$datos/vacia"

  if ! id "$usuario" >/dev/null 2>&1; then
    useradd --badname -M -d "$datos/raiz" -s /bin/sh "$usuario" || {
      echo "ftp.sh: no se pudo crear el usuario $usuario" >&2; return 1; }
  fi
  usermod -d "$datos/raiz" "$usuario"   # an account made by a run on another folder (CI's) gets this run's
  echo "$usuario:FTP_PASSWORD" | chpasswd
  # The chroot itself stays root's (vsftpd refuses a writable chroot unless told); its folders are the user's.
  chown root:root "$datos/raiz"
  chown -R "$usuario" "$datos/raiz/html" "$datos/raiz/datos"
  # The account of the program's own FTP server (FtpBraletro.vb: updates in /wsofys-7 and /varios, the
  # report of each update in /descargas, a company's data in /datos, the documents a company exports in
  # /jalmera/archivos/<company>: FUN-CARPETAFTP), with the password the code gives.
  id jalmera@braletro.example >/dev/null 2>&1 || useradd --badname -M -d "$datos/raiz" -s /bin/sh jalmera@braletro.example
  usermod -d "$datos/raiz" jalmera@braletro.example   # vsftpd enters the home before local_root: this run's
  echo "jalmera@braletro.example:<FTP_PASSWORD>" | chpasswd
  mkdir -p "$datos/raiz/wsofys-7" "$datos/raiz/varios" "$datos/raiz/descargas" "$datos/raiz/jalmera/archivos/EMP1"
  # The batch every update fetches from /varios, which no publish here uploads: a placeholder (install/).
  cp -n "$(dirname "${BASH_SOURCE[0]}")/../install/servact7.bat" "$datos/raiz/varios/"
  chown -R jalmera@braletro.example "$datos/raiz/datos" "$datos/raiz/wsofys-7" "$datos/raiz/varios" "$datos/raiz/descargas" "$datos/raiz/jalmera"

  if ! (exec 3<>/dev/tcp/127.0.0.1/"$puerto") 2>/dev/null; then
    cat >"$datos/vsftpd.conf" <<EOF
listen=YES
listen_ipv6=NO
listen_address=127.0.0.1
listen_port=$puerto
background=NO
anonymous_enable=NO
local_enable=YES
write_enable=YES
local_umask=022
chroot_local_user=YES
local_root=$datos/raiz
pasv_enable=YES
pasv_address=127.0.0.1
pasv_min_port=30000
pasv_max_port=30100
pam_service_name=vsftpd
userlist_enable=NO
secure_chroot_dir=$datos/vacia
seccomp_sandbox=NO
isolate=NO
isolate_network=NO
xferlog_enable=YES
vsftpd_log_file=$datos/vsftpd.log
dual_log_enable=NO
EOF
    (setsid vsftpd "$datos/vsftpd.conf" >>"$datos/vsftpd.out" 2>&1 &)
    for i in $(seq 30); do
      (exec 3<>/dev/tcp/127.0.0.1/"$puerto") 2>/dev/null && break
      sleep 1
    done
  fi
  export PRINEREX_FTP=127.0.0.1:$puerto
  export PRINEREX_FTP_DIR=$datos
}

prinerex_ftp
