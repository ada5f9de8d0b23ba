Imports System.Data.SqlClient
Imports System.Net.Mail
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

#Region " declarations "
#End Region

#Region " comun "
#End Region

#Region " setfunciones "
    ''' <summary>
    ''' Rebuilds the catalogue of script functions shown to screen designers. It has one row per
    ''' Carga_1_Funcion call, in call order. Funciones has no primary key, so the same name can
    ''' appear twice.
    ''' </summary>
    Private Sub Carga_Funciones()
        ' A new table replaces any previous one, so calling this again starts the catalogue from
        ' empty rather than adding to it.
        Funciones = New DataTable

        ' Every column except NPARAM is a string. Carga_1_Funcion writes to these columns by name,
        ' so renaming a column here means renaming it there too.
        Dim Dc As DataColumn

        Dc = New DataColumn
        Dc.DataType = System.Type.GetType("System.String")
        Dc.ColumnName = "FUNCION"
        Dc.Caption = Dc.ColumnName
        Funciones.Columns.Add(Dc)

        Dc = New DataColumn
        Dc.DataType = System.Type.GetType("System.Int32")
        Dc.ColumnName = "NPARAM"
        Dc.Caption = Dc.ColumnName
        Funciones.Columns.Add(Dc)

        Dc = New DataColumn
        Dc.DataType = System.Type.GetType("System.String")
        Dc.ColumnName = "EJEM1"
        Dc.Caption = Dc.ColumnName
        Funciones.Columns.Add(Dc)

        Dc = New DataColumn
        Dc.DataType = System.Type.GetType("System.String")
        Dc.ColumnName = "DEJEM1"
        Dc.Caption = Dc.ColumnName
        Funciones.Columns.Add(Dc)

        Dc = New DataColumn
        Dc.DataType = System.Type.GetType("System.String")
        Dc.ColumnName = "EJEM2"
        Dc.Caption = Dc.ColumnName
        Funciones.Columns.Add(Dc)

        Dc = New DataColumn
        Dc.DataType = System.Type.GetType("System.String")
        Dc.ColumnName = "DEJEM2"
        Dc.Caption = Dc.ColumnName
        Funciones.Columns.Add(Dc)

        Dc = New DataColumn
        Dc.DataType = System.Type.GetType("System.String")
        Dc.ColumnName = "EJEM3"
        Dc.Caption = Dc.ColumnName
        Funciones.Columns.Add(Dc)

        Dc = New DataColumn
        Dc.DataType = System.Type.GetType("System.String")
        Dc.ColumnName = "DEJEM3"
        Dc.Caption = Dc.ColumnName
        Funciones.Columns.Add(Dc)

        ' The first argument is both the first example and the source of the function name. Names
        ' are cut by position, so each name, including "FUN-", must be exactly 14 characters with
        ' "=" as character 16. Short names are padded with "-" for this reason, as in
        ' "FUN-IMPRIMIR--".
        Carga_1_Funcion("(FUN-PROXIM-LIN=DAC)", "VA A LA PROXIMA LINEA DE UNA LISTA SECUNDARIA")
        Carga_1_Funcion("(FUN-ANTERI-LIN=DAC)", "VA A LA LINEA ANTERIOR DE UNA LISTA SECUNDARIA")
        Carga_1_Funcion("(FUN-NO-SIGUIEN=)", "NO PERMITE QUE SE ACTIVE EL SIGUIENTE CAMPO QUE IRIA DESPUES DE UN INTRO P.E.")
        Carga_1_Funcion("(FUN-SI-SIGUIEN=)", "ACTIVA EL FUNCIONAMIENTO NORMAL DE IR DE UN CAMPO A OTRO CON INTRO")
        Carga_1_Funcion("(FUN-EJECUTABOT=HER-BUS)", "REALIZA LAS ACCIONES DE UN BOTON")
        Carga_1_Funcion("(FUN-COPIAR-DOC=E|ALB|0|11111|E|FAC|0|22222)", "COPIA EL DETALLE DE UN DOCUMENTO EN OTRO")
        Carga_1_Funcion("(FUN-COPIARPANT=)", "COPIA UNA PANTALLA")
        Carga_1_Funcion("(FUN-COPIAR-ESC=ARTICULO1|ARTICULO2)", "COPIA UN ESCANDALLO")
        Carga_1_Funcion("(FUN-ABRE-PANTA=M-ART|(FUN-XXX))", "CARGA UNA PANTALLA (VISTA PREVIA)")
        ' When the second example is given, it goes into EJEM2 with an empty description.
        Carga_1_Funcion("(FUN-CARGA-CONF=)", "CARGA LA CONFIGURACION DEL CONFIG.MDB", "(FUN-CARGA-CONF=M-ART)")
        Carga_1_Funcion("(FUN-TEXTO-ACD-=)", "PROCESA LAS ACCIONES DE DESPUES DE UN TEXTO")
        Carga_1_Funcion("(FUN-FECHA-AÑO-=)", "DEVUELVE EL AÑO ACTUAL")
        Carga_1_Funcion("(FUN-COPIARFICH=C:\FIC1.TXT|C:\FIC2.TXT)", "COPIA UN FICHERO")
        Carga_1_Funcion("(FUN-EJECUTAPRG=C:\PRUEBA.EXE)", "EJECUTA UN FICHERO EXTERNO", "(FUN-EJECUTAPRG=C:\LOQUESEA.BAT)")
        Carga_1_Funcion("(FUN-INSTRUCSQL=UPDATE ART SET PV4ART = PV3ART)", "EJECUTA UNA INSTRUCCION SQL")
        Carga_1_Funcion("(FUN-SELECCIONA=SELECT NOMCLI FROM CLI WHERE CODCLI = 1)", "SELECCIONA UN DATO DE LA BASE DE DATOS")
        Carga_1_Funcion("(FUN-AVISOS-CLI=@CLICAC)", "MUESTRA LOS AVISOS DEL CLIENTE")
        Carga_1_Funcion("(FUN-AVISOS-PRO=@PROCFP)", "MUESTRA LOS AVISOS DEL PROVEEDOR")
        Carga_1_Funcion("(FUN-CALCULAMAX=DFC|LINDFC|DOCDFC='@DOCCFC' AND TIPDFC='@TIPDFC' AND CDCDFC=@CDCDFC)", "CALCULA EL MAXIMO VALOR DE UN CAMPO DE UN FICHERO", "(FUN-CALCULAMAX=CLI|CODCLI|)")
        Carga_1_Funcion("(FUN-CALCOPERAC=12|+|32|...)", "CALCULA UNA OPERACION", "(FUN-CALCOPERAC=1|+|(FUN-CALCULAMAX=CLI|CODCLI|))")
        Carga_1_Funcion("(FUN-CALC-FECHA=!HOY|-|30)", "CALCULA LA FECHA QUITADO O PONIENDO DIAS A HOY")
        Carga_1_Funcion("(FUN-DEPURAMEN=)", "ACTIVA O DESACTIVA LOS MENSAJES DE DEPURACION")
        Carga_1_Funcion("(FUN-DEPURAFIC=)", "ACTIVA O DESACTIVA LA ESCRITURA EN EL FICHERO DEPURA.TXT")
        Carga_1_Funcion("(FUN-ACTIVA-LIS=DAC)", "ACTIVA UNA LISTA SECUNDARIA")
        Carga_1_Funcion("(FUN-TABVISIBLE=2|NO)", "OCULTA UNA PESTAÑA DE UN TAB")
        Carga_1_Funcion("(FUN-COND-MODIF=ACCIONES SI|ACCIONES NO)", "EJECUTA LAS ACCIONES O NO SEGUN SI ESTAMOS O NO EN MODIFICACIONES")
        Carga_1_Funcion("(FUN-COND-ALTAS=ACCIONES SI|ACCIONES NO)", "EJECUTA LAS ACCIONES O NO SEGUN SI ESTAMOS O NO EN ALTAS")
        Carga_1_Funcion("(FUN-ENABLE-TXT=BUS01|N)", "HABILITA O DESHABILITA UN CAMPO DE TEXTO", "(FUN-ENABLE-TXT=BUS01|S)")
        Carga_1_Funcion("(FUN-ENABLE-BOT=HER-ACE|N)", "HABILITA O DESHABILITA UN BOTON", "(FUN-ENABLE-BOT=HER-ACE|S)")
        Carga_1_Funcion("(FUN-PROCESATRA=ENVIODATOS)", "PROCESA UNA CONFIGURACION DE CFGTRA DE ENVIO O RECEPCION DE DATOS")
        Carga_1_Funcion("(FUN-MUESTRATXT=)", "MUESTRA TODOS LOS TEXTOS QUE TENGA LA PANTALLA")
        Carga_1_Funcion("(FUN-ENABLETTXT=)", "HABILITA TODOS LOS TEXTOS QUE TENGA LA PANTALLA")
        Carga_1_Funcion("(FUN-COND-ENTXT=CODCLI|ACCIONES SI|ACCIONES NO)", "EJECUTA UNAS ACCIONES O NO DEPENDIENDO DE SI UN TEXTO ESTA HABILITADO O NO")
        Carga_1_Funcion("(FUN-CONDIC-TAB=1|ACCIONES SI|ACCIONES NO)", "EJECUTA UNAS ACCIONES U OTRAS EN FUNCION DEL TAB ACTIVO")
        Carga_1_Funcion("(FUN-ACTIVA-TAB=3)", "ACTIVA UNA PESTAÑA ")
        Carga_1_Funcion("(FUN-DESACT-LIS=DAC)", "DESACTIVA UNA LISTA SECUNDARIA")
        Carga_1_Funcion("(FUN-COMACT-CUA=@TEXTODELCUADRO)", "COMPRUEBA LA ACTIVACION DE UN CUADRO EN FUNCION DE LA ACTIVACION DEL TEXTO DE ESE CUADRO")
        Carga_1_Funcion("(FUN-DESACT-BOT=HER-GRA)", "DESACTIVA UN BOTON")
        Carga_1_Funcion("(FUN-ACTIVA-BOT=HER-GRA)", "ACTIVA UN BOTON")
        ' This is the only entry that fills all three example and description pairs.
        Carga_1_Funcion("(FUN-IMPRIMELIS=CAC_010.RPT|REGACT|ALBARANES|(VALORA|N|TEXTOS|N))", "IMPRIME DIRECTAMENTE EL CAC_010.RPT POR LA IMPRESORA ALBARANES SIN VALORAR Y CON TEXTOS", "(FUN-IMPRIMELIS=CRC_010.RPT|REGACT|)", "IDEM POR LA IMPRESORA POR DEFECTO", "(FUN-IMPRIMELIS=CRC_010*|REGACT|ALBARANES)", "SALE LA PANTALLA CON TODOS LOS CRC PARA SELECCIONAR")
        Carga_1_Funcion("(FUN-IMPRIMIR--=REGACT)", "IMPRIME EL REGISTRO ACTUAL")
        Carga_1_Funcion("(FUN-COPIAR-TAR=CLIINI|CLIFIN|ARTICULO)", "COPIA UNA TARIFA DE UN CLIENTE A OTRO")
        Carga_1_Funcion("(FUN-LEER-REGIS=CLI;CODCLI|NOMCLI,TELCLI,POBCLI|CODCLI=30;#CODIGO|#NOMBRE|#TELEFONO|#POBLACION)", "LEE DATOS DE UN FICHERO Y LOS PONE EN CAMPOS DE PANTALLA")
        Carga_1_Funcion("(FUN-GRABAR-LIS=)", "GRABA TODOS LOS CAMBIOS QUE ESTÉN PENDIENTES EN LAS LISTAS")
        Carga_1_Funcion("(FUN-GRAB-REGIS=CLI;CODCLI|NOMCLI|TELCLI|POBCLI;CODCLI=30;#CODIGO|#NOMBRE|#TELEFONO|#POBLACION)", "ESCRIBE DATOS EN UN FICHERO")
        Carga_1_Funcion("(FUN-CUENTAPUNT=@CUENTA)", "PONE LOS CEROS DE UNA CUENTA CONTABLE CUANDO TECLEAMOS EL . O LA , EN MEDIO")
        Carga_1_Funcion("(FUN-CALCULANIF=@CIF)", "CALCULA LA LETRA DEL NIF")
        Carga_1_Funcion("(FUN-BUCLEDATOS=SELECT * FROM CLI|(FUN-XXXXXXXXXX=)(FUN-yyyyyyyyyy=))", "SELECCIONA UNOS DATOS Y REALIZA UN BUCLE CON ELLOS, PROCESANDO LAS FUNCIONES INDICADAS PARA CADA REGISTRO", "(FUN-BUCLEDATOS=(FUN-CONCATENAR=SELECT * FROM CLI WHERE|(FUN-CONSTRUYE-=N|CODCLI|1:100|N|NOMCLI|A*|A))|(FUN-MENSAJE-01=(FUN-CONCATENAR=Codigo:|!D-CODCLI|Nombre:|!D-NOMCLI))")
        Carga_1_Funcion("(FUN-AÑO-FECHA-=@FECHA)", "DEVUELVE EL AÑO DE LA FECHA")
        Carga_1_Funcion("(FUN-CONSTRUYE=N|CODCLI|1:10|N|NOMCLI|A*|A|10:20|FECCLI|F|...)", "CONSTRUYE UN FILTRO. LA PRIMERA N SIGNIFICA SI ES LISTADO SI O NO")
        Carga_1_Funcion("(FUN-MEDIDA-DES=@MATDES|@MEDDES|#IMPDES)", "CORRIGE EL IMPORTE DEL MATERIAL EN FUNCION DE LAS MEDIDAS DE FABRICACION Y LAS MEDIDAS QUE SE USAN PARA INCORPORARLO A UN ESCANDALLO DE ORDEN SUPERIOR")
        Carga_1_Funcion("(FUN-CANCELABOT=AVISO CANCELADO PORQUE LO QUE SEA)", "CANCELA EL BOTON QUE SE ACABA DE PULSAR")
        Carga_1_Funcion("(FUN-HAZ-COBROS=@ACUMULA)", "LLAMADA A LA CONFIRMACIÓN DE LOS COBROS, PAGOS, TALONES, ETC QUE ESTÉN EN CO1")
        Carga_1_Funcion("(FUN-HAZ-PAGOS-=@ACUMULA)", "LLAMADA A LA CONFIRMACIÓN DE LOS PAGOS QUE ESTEN EN PA1")
        Carga_1_Funcion("(FUN-CANCELA-AC=)", "CANCELA LA ACCION QUE SE ESTA REALIZANDO EN ESE MOMENTO. P.E. GRABAR UNA LINEA DEL DETALLE")
        Carga_1_Funcion("(FUN-SINUEVALIN=(FUN-XXXXXXXXX=)(FUN-YYYYYYYYYY=))", "EJECUTA LAS ACCIONES SI ES UNA LINEA NUEVA. UNA DE LAS ACCIONES PODRIA SER (FUN-CANCELA-AC=)")
        Carga_1_Funcion("(FUN-SIMODIFLIN=(FUN-XXXXXXXXXX=)(FUN-YYYYYYYYYY=))", "EJECUTA LAS ACCIONES SI ES UNA MODIFICACION DE UNA LINEA. P.E. UNA DE LAS ACCIONES PUEDE SER (FUN-CANCELA-AC=)")
        Carga_1_Funcion("(FUN-REC-SALDOS=)", "RECALCULA LOS SALDOS DE LA CONTABILIDAD")
        Carga_1_Funcion("(FUN-FECHA-ESOK=@FECHA|01/01/2002|31/12/2008)", "COMPRUEBA SI UNA FECHA ESTA ENTRE DOS FECHAS EN CONCRETO. DEVUELVE SI O NO")
        Carga_1_Funcion("(FUN-ASIGNACION=CODCLI|23)", "ASIGNA UN TEXTO O VALOR A UNA CASILLA DE TEXTO")
        Carga_1_Funcion("(FUN-MENSAJE-01=EL MENSAJE QUE DESEE)", "MUESTRA UN MENSAJE")
        Carga_1_Funcion("(FUN-MENSAJE-SN=¿Desea hacer las acciones Si?|ACCIONES SI|ACCIONES NO)", "EJECUTA UNAS ACCIONES U OTRAS EN FUNCION DE SI SE ELIGE S O N. POR DEFECTO SE PONE QUE N")
        Carga_1_Funcion("(FUN-MENSAJE-NS=ACCIONES SI|ACCIONES NO)", "EJECUTA UNAS ACCIONES U OTRAS EN FUNCION DE SI SE ELIGE S O N. POR DEFECTO SE PONE QUE S")
        Carga_1_Funcion("(FUN-CANCELAR--=)", "CANCELA LO QUE SE ESTE HACIENDO. P.E. ALTAS O MODIFICACIONES")
        Carga_1_Funcion("(FUN-ENFOCA-LIS=)", "ENFOCA LA LISTA PRINCIPAL")
        Carga_1_Funcion("(FUN-ENFOCA-TXT=CODCLI)", "ENFOCA UN TEXTO. EL CURSOR SE PONE EN EL TEXTO")
        Carga_1_Funcion("(FUN-ASIGNACIO1=NOMCLI|@RZSCLI)", "ASIGNA SI ES UN TEXTO Y ESTÁ EN BLANCO")
        Carga_1_Funcion("(FUN-ASIGNACIO2=CODCLI|33)", "ASIGNA SI ES UN NUMERO Y ES CERO")
        Carga_1_Funcion("(FUN-ASIGNACIOE=CODCLI|33)", "ASIGNA SI ESTA HABILITADO")
        Carga_1_Funcion("(FUN-CONCATENAR=DATO1|DATO2|DATO3|...)", "CONCATENA UNA SERIE DE DATOS")

        Carga_1_Funcion("(FUN-ACTU-LISTA=LISTA)", "ACTUALIZA LA LISTA PRINCIPAL", "(FUN-ACTU-LISTA=DAC)", "ACTUALIZA LA LISTA SECUNDARIA DAC")
        Carga_1_Funcion("(FUN-ACTU-LIS-C=CAC|ESTCAC = 'P' AND CLICAC = @CODCLI AND NRECAC = 'PRUEBA')", "ACTUALIZA LA LISTA CON UNAS CONDICIONES DE SELECCION")

        Carga_1_Funcion("(FUN-CALCULAFOR=10 * 2 - @LINEA)", "CALCULA UNA FORMULA MATEMATICA")
        Carga_1_Funcion("(FUN-PRIMER-LIN=DAC)", "VA A LA PRIMERA LINEA DE UNA LISTA SECUNDARIA")
        Carga_1_Funcion("(FUN-ULTIMA-LIN=DAC)", "VA A LA ULTIMA LINEA DE UNA LISTA SECUNDARIA")
        Carga_1_Funcion("(FUN-BOTVISIBLE=HERGRA|SI|HER-BUS|NO|...)", "VISUALIZA O NO LOS BOTONES")
        Carga_1_Funcion("(FUN-TXTVISIBLE=CODCLI|NO|NOMCLI|SI|RZSCLI|SI)", "VISUALIZA O NO LOS TEXTOS")
        Carga_1_Funcion("(FUN-LBLVISIBLE=CODCLI|NO|NOMCLI|SI|RZSCLI|SI)", "VISUALIZA O NO LOS LABELS")
        Carga_1_Funcion("(FUN-ACTUCUADRO=CUADROIVA|IVACLI)", "ACTUALIZA EL CUADROIVA EN FUNCION DEL TEXTO IVACLI")
        Carga_1_Funcion("(FUN-BORRALINEA=DAC)", "BORRA LA LINEA ACTUAL DE UNA LISTA SECUNDARIA")
        Carga_1_Funcion("(FUN-GRABALINEA=DAC)", "GRABA LA LINEA ACTUAL DE UNA LISTA SECUNDARIA")
        Carga_1_Funcion("(FUN-AÑADELINEA=DAC)", "GENERA UNA LINEA NUEVA EN UNA LISTA SECUNDARIA")
        Carga_1_Funcion("(FUN-CALCMAXLIN=DFC|LINDFC)", "CALCULA EL VALOR MÁXIMO DE UNA LISTA.EL NOMBRE DE LA LISTA DEBE COINCIDIR CON EL NOMBRE DE LA TABLA")
        Carga_1_Funcion("(FUN-CONDVALORS=(@PROCLI|=|VALENCIA)(@POBCLI|=|SEDAVI)|(FUN-XXXX1)(FUN-XXXX2)|(FUN-YYYY1)(FUN-YYYY2))", "EJECUTA UNAS ACCIONES U OTRAS EN FUNCION DE UNAS CONDICIONES SOBRE VALORES DE TEXTOS")
        Carga_1_Funcion("(FUN-MAX-VALORN=@TOTDAC|@WTOT)", "DEVUELVE EL MAXIMO VALOR DE DOS NUMEROS")
        Carga_1_Funcion("(FUN-GRABA-FILA=)", "GRABA LA FILA DE UN BUCLE")
        Carga_1_Funcion("(FUN-REDONDEADO=@VALOR|@REDONDEO)", "REDONDEA UNA CIFRA")
        Carga_1_Funcion("(FUN-VARIACION%=@VALOR|@PORCENTAJE)", "VARIA EN UN PORCENTAJE UNA CIFRA")
        Carga_1_Funcion("(FUN-FICHAR-CLU=)", "FICHA LA ENTRADA O LA SALIDA DEL USUARIO")
        Carga_1_Funcion("(FUN-FICHAR-VER=)", "DEVUELVE Y MUESTRA LOS FICHAJES DE HOY DEL USUARIO")
        Carga_1_Funcion("(FUN-TARMARCHAS=)", "DA PUESTO EN LA CLASIFICACION A LAS LLEGADAS DE LAS MARCHAS")
        Carga_1_Funcion("(FUN-TOPAZFORM-=)", "TOMA LA FIRMA EN LA TABLETA DE FIRMAS (FIRMA.JPG)")
        Carga_1_Funcion("(FUN-FIRMAR-BOR=LINEA1|LINEA2|LINEA3)", "PONE EN BLANCO EL RECUADRO DE FIRMA DE LA PANTALLA")
        Carga_1_Funcion("(FUN-FIRMAR-GUA=)", "GUARDA LA FIRMA DEL RECUADRO EN FIRMA.JPG")
        Carga_1_Funcion("(FUN-ARTCENTROF=C:\CATALOGO.TXT)", "IMPORTA EL CATALOGO DE ARTICULOS DEL MAYORISTA FARMACEUTICO")
        Carga_1_Funcion("(FUN-PEDIDOFARM=PED|0|12345)", "ENVIA UN PEDIDO DE PROVEEDOR AL MAYORISTA FARMACEUTICO")
        Carga_1_Funcion("(FUN-TELEFONO-L=600000000)", "LLAMA A UN TELEFONO POR LA CENTRALITA")
        Carga_1_Funcion("(FUN-TELEFONO-M=600000000|MENSAJE)", "ENVIA UN SMS A UN TELEFONO")
        Carga_1_Funcion("(FUN-FOTOSTECNI=)", "GUARDA EN SUS PEDIDOS LAS FOTOS QUE LLEGAN POR CORREO")
        Carga_1_Funcion("(FUN-GENERALIED=)", "CREA LOS PEDIDOS DE LOS CORREOS DE ENCARGOS DE LA BANDEJA DE ENTRADA")
        Carga_1_Funcion("(FUN-UNIONRECIB=S|||ANT|0|1|1|FAC|0|5|1|E|0|01/01/2024)", "UNE EL IMPORTE PENDIENTE DE UN RECIBO A OTRO")
        Carga_1_Funcion("(FUN-COMPENSANT=FAC|0|5|1|01/01/2024|31/12/2024)", "COMPENSA LOS ANTICIPOS DEL PROVEEDOR CON SU FACTURA")
        Carga_1_Funcion("(FUN-NEWCAR-TPV=FAC|0|5|3|01/01/2024|1|01/02/2024|100|0|)", "CREA EL RECIBO DE UNA FACTURA DEL TPV")
        Carga_1_Funcion("(FUN-CAMBALBC01=01/01/2024|ALB|0|12345)", "PASA A TIPO 1 LOS ALBARANES DE CLIENTES PENDIENTES")
        Carga_1_Funcion("(FUN-CAMBALBC10=01/01/2024|ALB|1|12345)", "PASA A TIPO 0 LOS ALBARANES DE CLIENTES PENDIENTES")
        Carga_1_Funcion("(FUN-CAMBPEDC01=01/01/2024|PED|0|12345)", "PASA A TIPO 1 LOS PEDIDOS DE CLIENTES PENDIENTES")
        Carga_1_Funcion("(FUN-CAMBPEDC10=01/01/2024|PED|1|12345)", "PASA A TIPO 0 LOS PEDIDOS DE CLIENTES PENDIENTES")
        Carga_1_Funcion("(FUN-CAMBALBP01=01/01/2024|ALB|0|12345)", "PASA A TIPO 1 LOS ALBARANES DE PROVEEDORES PENDIENTES")
        Carga_1_Funcion("(FUN-CAMBALBP10=01/01/2024|ALB|1|12345)", "PASA A TIPO 0 LOS ALBARANES DE PROVEEDORES PENDIENTES")
        Carga_1_Funcion("(FUN-CAMBPEDP01=01/01/2024|PED|0|12345)", "PASA A TIPO 1 LOS PEDIDOS DE PROVEEDORES PENDIENTES")
        Carga_1_Funcion("(FUN-CAMBPEDP10=01/01/2024|PED|1|12345)", "PASA A TIPO 0 LOS PEDIDOS DE PROVEEDORES PENDIENTES")
        Carga_1_Funcion("(FUN-CAMBLALB01=ALB|0|12345|10)", "PASA UNA LINEA DE ALBARAN DE CLIENTE A SU ALBARAN DE TIPO 1")
        Carga_1_Funcion("(FUN-CAMBLFAC01=FAC|0|12345|10)", "PASA UNA LINEA DE FACTURA DE CLIENTE A SU FACTURA DE TIPO 1")
        Carga_1_Funcion("(FUN-CAMBLPED01=PED|0|12345|10)", "PASA UNA LINEA DE PEDIDO DE CLIENTE A SU PEDIDO DE TIPO 1")
        Carga_1_Funcion("(FUN-PROCESAENT=12345|)", "REPARTE UNA ENTREGA A CLIENTE ENTRE SUS PEDIDOS PENDIENTES")
        Carga_1_Funcion("(FUN-PROCESAREC=)", "REPARTE LA RECEPCION DE LA PANTALLA ENTRE LOS PEDIDOS PENDIENTES DEL PROVEEDOR")
        Carga_1_Funcion("(FUN-GENALBDMED=01/01/2024|31/01/2024|1|99999|0|ZZZZ)", "GENERA LOS ALBARANES DE LAS MEDICIONES")
        Carga_1_Funcion("(FUN-GENALBCERT=12345|TEXTO|31/01/2024)", "GENERA EL ALBARAN DE LA MEDICION DE UN CONTRATO")
        Carga_1_Funcion("(FUN-GENALB-DHO=01/01/2024|31/01/2024|1|99999|0|ZZZZ|0|ZZZZ|0|9999|A|ZZZZ)", "GENERA LOS ALBARANES DE LAS HORAS (DHO)")
        Carga_1_Funcion("(FUN-GENALB-DFP=01/01/2024|31/01/2024|1|99999|0|ZZZZ|0|ZZZZ)", "GENERA LOS ALBARANES DE LAS FACTURAS DE PROVEEDOR DE LOS CENTROS DE COSTE")
        Carga_1_Funcion("(FUN-GENALBPART=01/01/2024|31/01/2024|1|99999)", "GENERA LOS ALBARANES DE LOS PARTES DE TRABAJO")
        Carga_1_Funcion("(FUN-GENCFAFANI=ES0000000001)", "GENERA LA FACTURA DE COMPRA DE UN ANIMAL")
        Carga_1_Funcion("(FUN-GENCFAPART=01/01/2024|31/01/2024)", "GENERA LAS FACTURAS DE COMPRA DE LOS PARTES DE TRABAJO")
        Carga_1_Funcion("(FUN-GENCFPVELL=01/01/2024|31/01/2024|31/01/2024|1|99999|0|9999)", "GENERA LAS FACTURAS DE PROVEEDOR DE LAS COMISIONES DE LAS MAQUINAS")
        Carga_1_Funcion("(FUN-GRABAR-CA1=)", "GRABA COMO ASIENTOS LOS APUNTES RAPIDOS DEL USUARIO")
        Carga_1_Funcion("(FUN-COPIARASIE=APU|12|01/01/2024|APU|APU|5|)", "COPIA LAS LINEAS DE UN ASIENTO EN EL DE LA PANTALLA")
        Carga_1_Funcion("(FUN-DOCESCANEA=)", "CARGA EN EL TEXTO DOCUMENTO EL DOCUMENTO ESCANEADO QUE SE ELIJA")
        Carga_1_Funcion("(FUN-MUESTRAMES=2024|0001|ART|)", "MUESTRA LAS CIFRAS DE CADA MES DEL AÑO DE UN ARTICULO, CLIENTE O PROVEEDOR")
        Carga_1_Funcion("(FUN-TARIFACLIS=1|99999|0|ZZZZ|03|01/01/2024||S|0|9999|N|||N|C:\TARIFA.XLS||)", "TARIFA DE PRECIOS DE LOS CLIENTES A EXCEL O PDF")
        Carga_1_Funcion("(FUN-GARANTICDC=3|S)", "MUESTRA LAS GARANTIAS EN VIGOR DE UN CLIENTE")
    End Sub
    ''' <summary>
    ''' Adds one catalogue row. Only Ejemplo1 is parsed. The other examples and descriptions are
    ''' stored unchanged, and any that are omitted are stored as empty strings, not as DBNull.
    ''' </summary>
    Private Sub Carga_1_Funcion(Ejemplo1 As String, Dejemplo1 As String, _
                                Optional Ejemplo2 As String = "", Optional Dejemplo2 As String = "", _
                                Optional Ejemplo3 As String = "", Optional Dejemplo3 As String = "")
        Dim Fila As DataRow
        Dim Campos() As String
        Fila = Funciones.NewRow
        ' Skips the opening "(" and keeps the next 15 characters, so the stored name includes the
        ' trailing "=". For example, "(FUN-PROXIM-LIN=DAC)" gives "FUN-PROXIM-LIN=".
        Fila("FUNCION") = Mid(Ejemplo1, 2, 15)
        ' Passes the text starting at character 16, which is the "=", on to Get_Campos. For
        ' "(FUN-PROXIM-LIN=DAC)" this is "=DAC)". Both Mid calls rely on the same fixed position
        ' of "=".
        Campos = Get_Campos(Mid(Ejemplo1, 16, Len(Ejemplo1)))

        ' If the last element is "...)", the example lists a variable number of arguments, as in
        ' "(FUN-CONCATENAR=DATO1|DATO2|DATO3|...)". Such entries get NPARAM 0. This means 0 covers
        ' both "no arguments" and "any number of arguments".
        If Campos(UBound(Campos, 1)) = "...)" Then
            Fila("NPARAM") = 0
        ElseIf UBound(Campos, 1) = 1 Then
            If Campos(1) = "=)" Then
                Fila("NPARAM") = 0
            Else
                Fila("NPARAM") = UBound(Campos, 1)
            End If
        Else
            ' In every remaining case, the count is the upper bound of the array returned by
            ' Get_Campos.
            Fila("NPARAM") = UBound(Campos, 1)
        End If
        ' EJEM1 holds the whole example, including the parentheses. FUNCION holds only the
        ' 15-character slice taken from it.
        Fila("EJEM1") = Ejemplo1
        Fila("DEJEM1") = Dejemplo1
        Fila("EJEM2") = Ejemplo2
        Fila("DEJEM2") = Dejemplo2
        Fila("EJEM3") = Ejemplo3
        Fila("DEJEM3") = Dejemplo3
        Funciones.Rows.Add(Fila)
    End Sub
#End Region

#Region " carga_pantalla "
#End Region

#Region " funciones "
#End Region

#Region " eventos "
#End Region

End Class
