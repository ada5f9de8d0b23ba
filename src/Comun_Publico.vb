' Holds the program's shared state as public members of a module, so every field has a single
' process-wide instance. Any code can read and write these fields without qualification and
' without locking. Constants fix credentials, server locations, version texts and per-table column
' lists. The remaining fields start at their type defaults (False, 0, Nothing, Date.MinValue) and
' keep them until other code assigns a value. The Columnas_* strings and the Ds* DataSets use the
' same three-letter suffixes: FRM, TXT, LBL, LIS, BOT, CUA and GRA.
Imports Microsoft.Reporting.WinForms

Partial Module Comun_Publico
    Public DiseñoFrm As Diseny
    ''' <summary>
    ''' Typed as Object, Glo_Objeto accepts any value. Using its members needs a cast or late
    ''' binding, and it is Nothing until something is assigned.
    ''' </summary>
    Public Glo_Objeto As Object

    ''' <summary>
    ''' Credentials and category codes are Const, so each use gets the value at compile time and it
    ''' cannot change at run time. Changing one needs a rebuild.
    ''' </summary>
    Public Const UsuWeb As String = "webuser@mail.example"
    Public Const PassWeb As String = "<WEB_PASSWORD>"
    Public Const Cat_Total As String = "CGPT--T00"
    Public Const Cat_Demo As String = "---------"
    Public Const SuperPass As String = "<SUPER_PASSWORD>"

    ''' <summary>
    ''' The SQL entry packs host, instance name and port into one string, in the host\instance,port
    ''' form that SQL Server clients accept.
    ''' </summary>
    Public Const Braletro_SERVIDOR As String = "\\fileserver.example"
    Public Const Braletro_ServidorSQL As String = "sqlserver.example\SQLEXPRESS2019,1433"
    Public Const Braletro_ServidorVirtual As String = "virtualserver.example"
    Public Const Braletro_ServidorInternet As String = "203.0.113.10"

    ''' <summary>
    ''' Both instance constants carry the same value, so code that picks either one reaches the same
    ''' server.
    ''' </summary>
    Public Const Mi_Instancia2005 As String = "devhost.example\SQL2019,1488"
    Public Const Mi_Instancia2012 As String = "devhost.example\SQL2019,1488"

    ''' <summary>
    ''' Each Columnas_* string is a comma-plus-space separated column list whose names all end in
    ''' that constant's own suffix. Apart from this FRM list, every list opens with an FRM-prefixed
    ''' column such as FRMTXT or FRMLBL.
    ''' </summary>
    Public Const Columnas_FRM As String = "NOMFRM, TITFRM, FICFRM, FI1FRM, FI2FRM, POXFRM, POYFRM, TAXFRM, TAYFRM, TABFRM, TAAFRM, PTXFRM, PTYFRM, TTXFRM, TTYFRM, ESTFRM, TIPFRM, T00FRM, T01FRM, T02FRM, T03FRM, T04FRM, T05FRM, T06FRM, T07FRM, T08FRM, T09FRM, T10FRM, T11FRM, T12FRM, T13FRM, T14FRM, T15FRM, T16FRM, T17FRM, T18FRM, T19FRM, T20FRM, AIAFRM, AFAFRM, AIMFRM, AFMFRM, AIBFRM, AFBFRM, IMAFRM, LISFRM, TALFRM, PLXFRM, PLYFRM, TLXFRM, TLYFRM, SELFRM, CONFRM, CFOFRM, TSEFRM, NSEFRM, POSFRM, FOCFRM, PASFRM, DATFRM, TECFRM, ABRFRM, ACIFRM, AAGFRM, ADGFRM, FSEFRM, FOAFRM, FOMFRM, ACLFRM, CORFRM, ACVFRM, FOBFRM, ATAFRM, PA1FRM, PA2FRM, AVIFRM, COLFRM, COFFRM, CLLFRM, CFLFRM, CLSFRM, CFSFRM, FNOFRM, FTIFRM, FTAFRM, AACFRM, AATFRM, SEUFRM, CLTFRM, CFTFRM"
    Public Const Columnas_TXT As String = "FRMTXT, NOMTXT, TABTXT, ORDTXT, TXTTXT, POXTXT, POYTXT, TAXTXT, TAYTXT, MAXTXT, TIPTXT, FORTXT, CARTXT, VISTXT, DEFTXT, EN1TXT, EN2TXT, EN3TXT, EN4TXT, CALTXT, MIVTXT, MAVTXT, OPTTXT, OBLTXT, ACTTXT, BORTXT, FNOTXT, FTATXT, FTITXT, WI1TXT, WI2TXT, ACATXT, ACMTXT, ACETXT, ACDTXT, LISTXT, COLTXT, CLETXT, COFTXT, CLDTXT, CFDTXT, ANTTXT, SIGTXT, REPTXT, BUSTXT, CONTXT, ORTTXT"
    Public Const Columnas_LBL As String = "FRMLBL, NOMLBL, TABLBL, ORDLBL, POXLBL, POYLBL, TAXLBL, TAYLBL, MAXLBL, TIPLBL, FORLBL, CARLBL, VISLBL, MODLBL, TXTLBL, ENLLBL, CALLBL, FONLBL, BORLBL, AJULBL, FNOLBL, FTALBL, FTILBL, COLLBL, COFLBL"
    Public Const Columnas_LIS As String = "FRMLIS, NOMLIS, FICLIS, ORDLIS, POXLIS, POYLIS, TAXLIS, TAYLIS, TABLIS, SELLIS, CONLIS, TSELIS, NSELIS, CARLIS, FSELIS, ACCLIS, FOALIS, ULTLIS, ACMLIS, CORLIS, AACLIS, ADOLIS, PA1LIS, PA2LIS, COLLIS, COFLIS, CSLLIS, CSFLIS, AAGLIS, FNOLIS, FTILIS, FTALIS, AANLIS, BORLIS, BDALIS, INSLIS, ORTLIS, CFTLIS, CLTLIS"
    Public Const Columnas_BOT As String = "FRMBOT, NOMBOT, TABBOT, ORDBOT, POXBOT, POYBOT, TAXBOT, TAYBOT, MAXBOT, TIPBOT, FORBOT, CARBOT, VISBOT, MODBOT, DEFBOT, ENLBOT, TXTBOT, BORBOT, IMABOT, CAMBOT, ACCBOT, ACTBOT, COLBOT, COFBOT, PASBOT, FNOBOT, FTIBOT, FTABOT, AC1BOT, ORTBOT"
    Public Const Columnas_CUA As String = "FRMCUA, NOMCUA, TXTCUA, TABCUA, CARCUA, POXCUA, POYCUA, TAXCUA, TAYCUA, FNOCUA, FTACUA, FTICUA, O01CUA, O02CUA, O03CUA, O04CUA, O05CUA, O06CUA, O07CUA, O08CUA, O09CUA, O10CUA, ACTCUA, VISCUA"
    Public Const Columnas_GRA As String = "FRMGRA, LINGRA, TABGRA, GRAGRA, COLGRA, ANCGRA, CORGRA, CARGRA, IMAGRA"

    Public i_logo As Image

    '----------------- INICIALIZADAS EN CARGA_CFG -----------------
    Public ResolucionX As Double, ResolucionY As Double
    ''' <summary>
    ''' Until they are set, these Doubles are 0. Dividing by them then yields Infinity or NaN
    ''' instead of raising an error.
    ''' </summary>
    Public CorrFuenteX As Double, CorrFuenteY As Double

    ''' <summary>
    ''' Screen sizes are Integer here, while Ancho_Pantalla_Deseado and Alto_Pantalla_Deseado are
    ''' String, so comparing the two needs a conversion.
    ''' </summary>
    Public Pantalla_Activa As Integer, Ancho_Pantalla As Integer
    Public Alto_Pantalla As Integer, Glo_Caja As Integer, Glo_PantaTacTec As Integer
    Public Glo_FormatoPantallas As Integer, Glo_MaxCODCTR As Integer
    Public BloqueoSegundos As Integer
    Public Pantalla_Inicial As String, Fecha_Clave As String
    Public Cat_Prg As String, Pantallas_No As String, Pantallas_Si As String
    Public Listados_No As String, Listados_Si As String
    Public Glo_linkadas As String, Glo_linkadas_ordenadas As String
    Public Ancho_Pantalla_Deseado As String, Alto_Pantalla_Deseado As String
    Public Tarea_Actual As String
    ''' <summary>
    ''' The weighing and serial settings are all held as String. Numeric ones such as ParBaudrate or
    ''' ParDataBits must be converted before arithmetic or before being passed where a number is
    ''' required.
    ''' </summary>
    Public ParPesaje As String, ParPesajecom As String, ParBaudrate As String, ParParity As String, ParDataBits As String
    Public ParStopBits As String, ParPesajeTcpIp As String, ParPesajePuerto As String, ParPesajeLecturas As String, ParPesajeComTimeout As String
    Public Susti_Frm As Boolean, Avisa_Error As Boolean, Ejecutando_Tarea As Boolean, Glo_Automatico As Boolean   'Inicializada en Inic_Variables
    Public Invidente As Boolean, Glo_Resumen As Boolean, Glo_No_Hagas_El_1 As Boolean
    Public Glo_Tpv As Boolean, Glo_Pda As Boolean  ' Monodisplay con (Tpv o Pda)
    Public Procesando_Bucle As Boolean
    Public EstaBloqueado As Boolean
    Public Leyendo_Peso As Boolean

    ''' <summary>
    ''' A Date field starts at Date.MinValue. Any elapsed time measured from it before the first
    ''' assignment is therefore enormous.
    ''' </summary>
    Public UltimoSegundoTecleado As Date
    ''' <summary>
    ''' Int16 holds at most 32767. With VB's default overflow checking, incrementing past that
    ''' throws OverflowException.
    ''' </summary>
    Public CTSTiempos As Int16

    ''' <summary>
    ''' Forms, Rpts, RptsCondicionFija, RptsCopias and Rdls are declared without bounds, so each is
    ''' Nothing until ReDim or an assignment gives it storage. Indexing one, or reading its Length,
    ''' before that throws NullReferenceException.
    ''' </summary>
    Public Forms() As Spanta
    Public Rpts() As CrystalDecisions.CrystalReports.Engine.ReportDocument
    Public RptsCondicionFija() As String
    Public RptsCopias() As String
#If False Then ' DUPLICADO Rdl_Str: la copia compilada está en Comun_Publico.Recalcula_Df2.vb:65-91 (ver README.md)
    Public Structure Rdl_Str
        Dim Vis As LocalReport
        Dim Cond As String
    End Structure
#End If
    Public Rdls() As Rdl_Str
    ''' <summary>
    ''' The Pantallas_* values are plain strings, so any set of screens they describe is kept as
    ''' text and has to be searched or split by the code that reads them.
    ''' </summary>
    Public Pantallas_Ram As String, Pantallas_Alt As String, Pantallas_Mod As String, Pantallas_Baj As String, Pantallas_NoBaj As String
    Public Existen_Tareas As Boolean, Existen_Tareas_PorSegundos As Boolean, Config_Sql As Boolean, Conexion_Siempre_Config As Boolean, Fuerza_Config_Mdb As Boolean
    Public Glo_ModoDemostracion As Boolean, Glo_Sistema_Paint2 As Boolean

    ''' <summary>
    ''' Version numbers are stored as text. Compared as strings, "11" sorts before "8".
    ''' </summary>
    Public Const VersionEXE As String = "11"
    Public Const Version2EXE As String = "8"
    Public Const VersionAct As String = "7"

    ''' <summary>
    ''' The Comm_* fields are shared slots rather than parameters. A value written by one caller
    ''' stays visible to every later reader until it is overwritten.
    ''' </summary>
    Public Comm_Pantalla As String
    Public Comm_IdPantalla As Int16
    Public Comm_PantallaTextosListado As Int16
    Public Comm_Pantalla_Acciones As String
    Public Comm_Envio As String
    Public Comm_Listado As String
    Public Comm_Par1 As String
    Public Comm_Par1b As String
    Public Comm_Par2 As String
    Public Comm_Par3 As String
    Public Comm_Par4 As String
    Public Comm_Par5 As String
    Public Comm_Par6 As String
    Public Comm_UCFGACC As String

    Public Comm_Enfoque As String

    Public Glo_PathSinEmp As String
    Public Glo_PathSin As String
#If False Then ' DUPLICADO Glo_Usu: la copia compilada está en Comun_Publico.Graba_Lee_Maw.vb:8 (ver README.md)
    Public Glo_Usu As String
#End If
    ''' <summary>
    ''' User and password fields start as Nothing. VB's = operator treats Nothing as equal to "",
    ''' while calling a String method on one throws NullReferenceException.
    ''' </summary>
    Public Glo_Usu_Ok As String
    Public Glo_NomUsu As String
    Public Glo_UltUsu As String
    Public Glo_Unidad As String, Glo_ClaveCorta As String    'Inicializada en Entrada_Codigo.cerrar finish
    Public Glo_Gru As String
    Public Glo_Pass As String
    Public Glo_Dns As String
    Public Glo_SqlUser As String
    Public Glo_SqlPass As String
    Public Glo_UsuPorta As String, Glo_EmpDir As String, Glo_Dns_Config As String, Config_Path As String
#If False Then ' DUPLICADO Glo_Emp_*: la copia compilada está en Comun_Publico.Graba_Lee_Maw.vb:9 (ver README.md)
    Public Glo_Emp_sub As String
    Public Glo_Emp_cif As String
    Public Glo_Emp_dir As String
    Public Glo_Emp_cpo As String
    Public Glo_Emp_pob As String
    Public Glo_Emp_prv As String
    Public Glo_Emp_tel As String, Glo_Emp_fax As String, Glo_Emp_ema As String, Glo_Emp_web As String, Glo_Emp_re1 As String, Glo_Emp_re2 As String
#End If
    Public Accesos_Varios As String, Glo_Avisos As String, Glo_Fpa_Minimos As String, AppDrive As String, Glo_Hoy As String, Glo_HoyCambiado As String
    Public Glo_DepuraMsg As String, Glo_PantaOriginal As String, Glo_TextoOriginal As String
    Public Glo_MainEmpresa As String, Glo_MainUsuario As String, Glo_MainPassword As String, Glo_Instrucciones_Main As String
    Public Glo_Ultimo_Mensaje As String, Glo_Nuevo_Mensaje As String
    Public Glo_Primeras_Tareas As String, Campos_Prohibidos_UPDATE As String, Tablas_Prohibidas_SELECT As String

    Public Glo_Alumno_Practicas As String
    Public Glo_AgenteWeb As String
    Public Glo_UsuarioWeb As String
    Public Glo_UsuCorrecto As String
    Public Glo_Licencia As String

    ''' <summary>
    ''' Each DataSet is Nothing until created. Reading Tables from one before then throws
    ''' NullReferenceException.
    ''' </summary>
    Public DsLBL As System.Data.DataSet
    Public DsFRM As System.Data.DataSet
    Public DsTXT As System.Data.DataSet
    Public DsBOT As System.Data.DataSet
    Public DsLIS As System.Data.DataSet
    Public DsCUA As System.Data.DataSet
    Public DsGRA As System.Data.DataSet
    Public DsAME As System.Data.DataSet
    Public DsTAR As System.Data.DataSet
    Public DsTAM As System.Data.DataSet
    Public DsFIC As System.Data.DataSet
    Public DsCOL As System.Data.DataSet
    Public DsCFGPRE As System.Data.DataSet
    Public DsSELECTS As System.Data.DataSet
    Public DsIDITRA As System.Data.DataSet

    ''' <summary>
    ''' Connection strings are ordinary String fields, so every part of the program uses whichever
    ''' value was assigned last.
    ''' </summary>
    Public Glo_Path_Braletro As String, Config_ConnSql As String, Licen_ConnSql As String, Glo_ConnStr As String
    Public Glo_Proceso As String, MiSelect As String
    Public Puesto_Inactivo As Boolean, Glo_Desarrollo As Boolean, Glo_DesarrolloBraletro As Boolean, Glo_Diseño As Boolean, Glo_Tallas As Boolean, Glo_TallasTPV As Boolean, Glo_PideImpresora As Boolean
    Public Glo_FrutasVerduras As Boolean
    Public CFGLIS_En_Config As Boolean, CFGPRE_En_Config As Boolean, PAR_En_Config As Boolean
    Public Accediendo_Cobol As Boolean, Glo_No_Enfoque_Envia As Boolean    'Evita Enfoque pa qui y resetea segundos.
    Public Glo_EsAdmin As Boolean, Glo_PulsandoTeclaTACTEC As Boolean, Glo_AbriendoPantaPorTeclaTACTEC As Boolean, Glo_Cerrando As Boolean


    Public Glo_PesoManual As Boolean    'al leer no pide permiso.
    Public Glo_Idioma As Boolean        'confirma si es ENLLBL # blanco
    Public Es_EmpresaOK As Boolean      'repuebla un LBL.glo en rojas/azuleras
    Public Glo_Lotes As Boolean, Glo_Caducidades As Boolean
    Public Glo_Salta_Fila_Bucle As Boolean
    Public Glo_Sin_Internet As Boolean              'Evita update, obiene...

    ''' <summary>
    ''' Because these are Const False, any If that tests one is decided at compile time, and its
    ''' True branch cannot run while the value stays False.
    ''' </summary>
    Public Const Desactiva_Desarrollo As Boolean = False
    Public Const DepClave As Boolean = False


    '-------------- TALLAS (Ordenadas en FIC|CAJ|ETQ(|NEG|PLA|TST)ordenadas)
    Public Pos_Talla As Short, Tam_Talla As Short

    Public Last_Pantalla As String
    Public Ultimo_Aviso As String
    Public WsofysPath As String
    Public WsofysPathOriginal As String
    ''' <summary>
    ''' Par_Tab and Funciones are DataTable references that stay Nothing until assigned. Every
    ''' holder of the same table sees changes made through either field.
    ''' </summary>
    Public Par_Tab As DataTable
    Public Funciones As DataTable
    Public No_Carga_Ram As Boolean, Existe_Logo As Boolean, Existe_Icono As Boolean
    Public UsaSELECTS As Boolean

    ''' <summary>
    ''' The bitmaps, icon and logo image hold GDI resources and are Nothing until loaded. Replacing
    ''' one does not release the previous object by itself.
    ''' </summary>
    Public CabBalPc As Bitmap
    Public PieBalPc As Bitmap
    Public i_icono As Icon
    Public SqlServer As Boolean
    Public SqlExpress As Boolean
    Public SqlDatos As String
    Public Fics_Ram As String
    ''' <summary>
    ''' Ds_Ram and Ds_Lis, like Ds_Comun and Es_Comun below, are separate DataSet slots. Assigning
    ''' one DataSet to two of them makes both names refer to the same object.
    ''' </summary>
    Public Ds_Ram As System.Data.DataSet
    Public Ds_Lis As System.Data.DataSet
    Public StdConn As String
    Public Const Tipos As Short = 14

    Public Ds_Comun As System.Data.DataSet
    Public Es_Comun As System.Data.DataSet
    Public Edita_Numeros_Ds_Comun As Boolean
    ''' <summary>
    ''' Fila_Comun, Fila_Comu2 and Fila_Var hold references to rows, not copies. Writing a field
    ''' through them changes that row inside its DataTable.
    ''' </summary>
    Public Fila_Comun As System.Data.DataRow
    Public Fila_Comu2 As System.Data.DataRow
    Public Fila_Var As DataRow
    ''' <summary>
    ''' MisFilas is Nothing until filled, for example with the row array that DataTable.Select
    ''' returns. Its Length is then the number of matching rows, which can be zero.
    ''' </summary>
    Public MisFilas() As System.Data.DataRow
    ''' <summary>
    ''' Max_Comun and Max_Insert are Short constants, so these limits are fixed at compile time and
    ''' any loop bounded by them stays within Short range.
    ''' </summary>
    Public Const Max_Comun As Short = 20
    Public Const Max_Insert As Short = 50

    Public Max_Tallas As Integer, Max_Colores As Integer
    ''' <summary>
    ''' Ultima_Hora_Tarea and Minutos_Faltan_Tarea are Double, while the task date and names are
    ''' String. Mixing them in one calculation needs explicit conversion.
    ''' </summary>
    Public Num_Tareas As Integer, Ultima_Hora_Tarea As Double
    Public Ultima_Tarea As String, Ultima_Fecha_Tarea As String
    Public Proxima_Tarea As String
    Public Minutos_Faltan_Tarea As Double
    Public Cfg As DataSet
    ''' <summary>
    ''' These Boolean flags all start False, so every path they guard stays off until code sets it.
    ''' </summary>
    Public Depura_Men As Boolean, Depura_Fic As Boolean, Depuracion As Boolean, Depura_Sii As Boolean
    Public Protegida As Boolean
    Public Control As Boolean
    Public Siempre_Abierta As Boolean
    Public Usa_Conexion As Boolean, Comprobando_Version As Boolean
    Public Password_Braletro As String
    Public DepuraTxt As String, _DepuraParada As String
    'Declaramos la variable Epelbalanza
    Public WEpelsa As Epelsa

    ''' <summary>
    ''' Private, so iDs is reachable only inside Comun_Publico, unlike every other field here, which
    ''' is Public.
    ''' </summary>
    Private iDs As Short
End Module
