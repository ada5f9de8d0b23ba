# Sourced by scripts/test.sh and scripts/start.sh: starts the database services the program talks to.
#
#  MariaDB   127.0.0.1:3316, its own data folder $PRINEREX_DB (default /var/tmp/prinerex-db, outside the
#            checkout), created on first use with lower_case_table_names=1 (the code writes table names in
#            any case) and the collation utf8mb4_uca1400_spanish_as_ci (compares as SQL Server's
#            Modern_Spanish_CI_AS: case-insensitive, trailing blanks ignored).
#            innodb_strict_mode=0: a table whose widest row passes InnoDB's page takes it with a warning,
#            as SQL Server creates one past its 8060 bytes (the company's ART, CLI... are that wide).
#            tmpdir in the data folder: servers in other namespaces name their temporary files alike.
#  Databases CONFIG (screens: db/config.sql) and EMP1 (the company: db/empresa.sql), loaded only when they
#            don't exist yet, so a second start keeps the data. MariaDB account sa / clave: the login that
#            install/CONFIG.TXT and install/SOFYSSQL.TXT give, which the stand-in passes on to MariaDB.
#            CONFIGCLI (db/config.sql too): the vendor's screens and published files, which the program's
#            update reads on its own server and through the linked server it names (stubs/SqlServer/Vinculados.vb).
#  Stand-in  stubs/SqlServer (SQL Server on TDS) on 127.0.0.1:1433, handing the statements to MariaDB.
#  Licences  the same program with --licencias on 127.0.0.1:1434: the licence server's stand-in, which
#            refuses every login (install/CONFIG.TXT points the program's licence server at it).
# Each step is skipped when it is already done or already running.

prinerex_servicios() {
  local raiz datos sock log i
  raiz=$(cd "$(dirname "${BASH_SOURCE[0]}")/.." && pwd)
  datos=${PRINEREX_DB:-/var/tmp/prinerex-db}
  sock=$datos/mysqld.sock
  log=$datos/servicios.log
  mkdir -p "$datos"

  if ! mariadb-admin --no-defaults --socket="$sock" -u "$(id -un)" ping >/dev/null 2>&1; then
    cat >"$datos/my.cnf" <<EOF
[mysqld]
datadir=$datos/data
socket=$sock
pid-file=$datos/mysqld.pid
port=3316
bind-address=127.0.0.1
lower_case_table_names=1
character_set_server=utf8mb4
collation_server=utf8mb4_uca1400_spanish_as_ci
innodb_strict_mode=0
tmpdir=$datos
skip-name-resolve
log-error=$datos/mariadb.err
EOF
    if [ ! -d "$datos/data/mysql" ]; then
      mariadb-install-db --defaults-file="$datos/my.cnf" --user="$(id -un)" \
        --auth-root-authentication-method=socket >>"$log" 2>&1
    fi
    (setsid mariadbd --defaults-file="$datos/my.cnf" --user="$(id -un)" >>"$log" 2>&1 &)
    for i in $(seq 60); do
      mariadb-admin --no-defaults --socket="$sock" -u "$(id -un)" ping >/dev/null 2>&1 && break
      sleep 1
    done
    if ! mariadb-admin --no-defaults --socket="$sock" -u "$(id -un)" ping >/dev/null 2>&1; then
      echo "services.sh: MariaDB no arranca (¿otro servidor en el puerto 3316?); ver $datos/mariadb.err" >&2
      return 1
    fi
  fi

  local sql="mariadb --no-defaults --socket=$sock -u $(id -un)"
  $sql -e "CREATE USER IF NOT EXISTS 'sa'@'127.0.0.1' IDENTIFIED BY 'clave'; GRANT ALL PRIVILEGES ON *.* TO 'sa'@'127.0.0.1';"
  local base fichero
  for base in CONFIG:config EMP1:empresa CONFIGCLI:config; do
    fichero=$raiz/db/${base#*:}.sql
    base=${base%%:*}
    if [ -z "$($sql -N -e "SELECT SCHEMA_NAME FROM information_schema.SCHEMATA WHERE SCHEMA_NAME = '$base'")" ]; then
      $sql -e "CREATE DATABASE $base"
      # The files are UTF-8 whatever the locale; utf8mb3, as a UTF-8 locale gives: with utf8mb4 the texts take
      # utf8mb4_general_ci and clash with the columns' collation (db/config.sql's REPLACE ... 'CFC|FAC').
      if ! $sql --default-character-set=utf8mb3 "$base" <"$fichero"; then
        $sql -e "DROP DATABASE $base"
        echo "services.sh: $fichero no se pudo cargar" >&2
        return 1
      fi
    fi
  done

  if ! (exec 3<>/dev/tcp/127.0.0.1/1433) 2>/dev/null; then
    dotnet build "$raiz/stubs/SqlServer/SqlServer.vbproj" -nologo -v q -clp:ErrorsOnly >>"$log" 2>&1 || {
      echo "services.sh: stubs/SqlServer no compila (ver $log)" >&2; return 1; }
    (setsid dotnet "$raiz/stubs/SqlServer/bin/Debug/net10.0/SqlServer.dll" 1433 --mariadb 127.0.0.1:3316 >>"$log" 2>&1 &)
    for i in $(seq 60); do
      (exec 3<>/dev/tcp/127.0.0.1/1433) 2>/dev/null && break
      sleep 1
    done
    (exec 3<>/dev/tcp/127.0.0.1/1433) 2>/dev/null || { echo "services.sh: el sustituto de SQL Server no escucha en 1433; ver $log" >&2; return 1; }
  fi
  # The licence server's stand-in (install/CONFIG.TXT: LICENCIAS|127.0.0.1,1434): it refuses every login.
  if ! (exec 3<>/dev/tcp/127.0.0.1/1434) 2>/dev/null; then
    (setsid dotnet "$raiz/stubs/SqlServer/bin/Debug/net10.0/SqlServer.dll" 1434 --licencias >>"$log" 2>&1 &)
    for i in $(seq 60); do
      (exec 3<>/dev/tcp/127.0.0.1/1434) 2>/dev/null && break
      sleep 1
    done
  fi
}

prinerex_servicios
