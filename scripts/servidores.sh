# Sourced by scripts/test.sh and scripts/start.sh: the stand-ins of the outside servers that the program's
# jobs talk to, on this machine (the servers the code names are never contacted).
#
#  Pedidos   stubs/ServidorPedidos, the pharmacy wholesaler's order server, on 127.0.0.1:5000 (the company
#            parameter SERVFARMA of db/empresa.sql points the orders here); its stock and the orders it
#            received in $PRINEREX_SERVIDORES/pedidos (EXISTENCIAS.TXT, PEDIDOS.TXT).
#  SMS       stubs/ServidorSms, the SMS server, on 127.0.0.1:65005; the messages in $PRINEREX_SERVIDORES/sms/SMS.TXT.
#  Báscula   stubs/Bascula, the weighing scale, on 127.0.0.1:5010 (the company parameters PESAJEPAR and
#            PESAJECOM of db/empresa.sql point the weighing screens here); the weight on its plate in
#            $PRINEREX_SERVIDORES/bascula/PESO.TXT (kilos).
#  WhatsApp  stubs/ServidorWhatsapp, the WhatsApp messages' service, on 127.0.0.1:5040 (the company parameter
#            SERVWHATS of db/empresa.sql points the messages here); the messages in $PRINEREX_SERVIDORES/whatsapp/WHATSAPP.TXT.
#  Exported  PRINEREX_SMS=127.0.0.1:65005 (read by the stand-in of SMSServerAPI.dll, stubs/Centralita),
#            PRINEREX_TELEFONO (the folder that stands for the phone, stubs/Centralita) and PRINEREX_SERVIDORES
#            (default: the folder of the databases, $PRINEREX_DB, with ".servidores" after it).
# Each server is skipped when something already listens on its port.

prinerex_servidores() {
  local raiz datos log nombre puerto carpeta i
  raiz=$(cd "$(dirname "${BASH_SOURCE[0]}")/.." && pwd)
  datos=${PRINEREX_SERVIDORES:-${PRINEREX_DB:-/var/tmp/prinerex-db}.servidores}
  log=$datos/servidores.log
  mkdir -p "$datos/telefono"
  for nombre in ServidorPedidos:5000:pedidos ServidorSms:65005:sms Bascula:5010:bascula ServidorWhatsapp:5040:whatsapp; do
    carpeta=${nombre##*:}; puerto=${nombre#*:}; puerto=${puerto%%:*}; nombre=${nombre%%:*}
    (exec 3<>/dev/tcp/127.0.0.1/"$puerto") 2>/dev/null && continue
    dotnet build "$raiz/stubs/$nombre/$nombre.vbproj" -nologo -v q -clp:ErrorsOnly >>"$log" 2>&1 || {
      echo "servidores.sh: stubs/$nombre no compila (ver $log)" >&2; return 1; }
    (setsid dotnet "$raiz/stubs/$nombre/bin/Debug/net10.0/$nombre.dll" "$puerto" "$datos/$carpeta" >>"$log" 2>&1 &)
    for i in $(seq 30); do
      (exec 3<>/dev/tcp/127.0.0.1/"$puerto") 2>/dev/null && break
      sleep 1
    done
  done
  export PRINEREX_SMS=127.0.0.1:65005 PRINEREX_TELEFONO=$datos/telefono PRINEREX_SERVIDORES=$datos
}

prinerex_servidores
