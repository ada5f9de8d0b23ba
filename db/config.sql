-- Configuration database CONFIG: every screen of the program is rows here (FR_MANT builds the form
-- from them). FRM one row per screen, TXT its fields, LBL labels, BOT buttons, LIS grids, CUA frames,
-- GRA charts (column lists: Comun_Publico.vb, Columnas_*); FIC the key columns of each table (Graba
-- builds its WHERE from them), COL column captions, AME customisations. Read through
-- Carga_Cfg/Carga_Panta_Config (Comun_Publico.4.vb, .6.vb); rows are loaded only with CARxxx = 'S'.
-- Loaded into an empty database by scripts/services.sh.

CREATE TABLE FRM (
  NOMFRM VARCHAR(50) NOT NULL DEFAULT '',
  TITFRM VARCHAR(200) NOT NULL DEFAULT '',
  FICFRM VARCHAR(50) NOT NULL DEFAULT '',
  FI1FRM VARCHAR(200) NOT NULL DEFAULT '',
  FI2FRM VARCHAR(200) NOT NULL DEFAULT '',
  POXFRM INT NOT NULL DEFAULT 0,
  POYFRM INT NOT NULL DEFAULT 0,
  TAXFRM INT NOT NULL DEFAULT 0,
  TAYFRM INT NOT NULL DEFAULT 0,
  TABFRM INT NOT NULL DEFAULT 0,
  TAAFRM INT NOT NULL DEFAULT 0,
  PTXFRM INT NOT NULL DEFAULT 0,
  PTYFRM INT NOT NULL DEFAULT 0,
  TTXFRM INT NOT NULL DEFAULT 0,
  TTYFRM INT NOT NULL DEFAULT 0,
  ESTFRM VARCHAR(10) NOT NULL DEFAULT '',
  TIPFRM VARCHAR(10) NOT NULL DEFAULT '',
  T00FRM VARCHAR(100) NOT NULL DEFAULT '',
  T01FRM VARCHAR(100) NOT NULL DEFAULT '',
  T02FRM VARCHAR(100) NOT NULL DEFAULT '',
  T03FRM VARCHAR(100) NOT NULL DEFAULT '',
  T04FRM VARCHAR(100) NOT NULL DEFAULT '',
  T05FRM VARCHAR(100) NOT NULL DEFAULT '',
  T06FRM VARCHAR(100) NOT NULL DEFAULT '',
  T07FRM VARCHAR(100) NOT NULL DEFAULT '',
  T08FRM VARCHAR(100) NOT NULL DEFAULT '',
  T09FRM VARCHAR(100) NOT NULL DEFAULT '',
  T10FRM VARCHAR(100) NOT NULL DEFAULT '',
  T11FRM VARCHAR(100) NOT NULL DEFAULT '',
  T12FRM VARCHAR(100) NOT NULL DEFAULT '',
  T13FRM VARCHAR(100) NOT NULL DEFAULT '',
  T14FRM VARCHAR(100) NOT NULL DEFAULT '',
  T15FRM VARCHAR(100) NOT NULL DEFAULT '',
  T16FRM VARCHAR(100) NOT NULL DEFAULT '',
  T17FRM VARCHAR(100) NOT NULL DEFAULT '',
  T18FRM VARCHAR(100) NOT NULL DEFAULT '',
  T19FRM VARCHAR(100) NOT NULL DEFAULT '',
  T20FRM VARCHAR(100) NOT NULL DEFAULT '',
  AIAFRM TEXT NOT NULL DEFAULT '',
  AFAFRM TEXT NOT NULL DEFAULT '',
  AIMFRM TEXT NOT NULL DEFAULT '',
  AFMFRM TEXT NOT NULL DEFAULT '',
  AIBFRM TEXT NOT NULL DEFAULT '',
  AFBFRM TEXT NOT NULL DEFAULT '',
  IMAFRM VARCHAR(200) NOT NULL DEFAULT '',
  LISFRM VARCHAR(50) NOT NULL DEFAULT '',
  TALFRM INT NOT NULL DEFAULT 0,
  PLXFRM INT NOT NULL DEFAULT 0,
  PLYFRM INT NOT NULL DEFAULT 0,
  TLXFRM INT NOT NULL DEFAULT 0,
  TLYFRM INT NOT NULL DEFAULT 0,
  SELFRM TEXT NOT NULL DEFAULT '',
  CONFRM TEXT NOT NULL DEFAULT '',
  CFOFRM TEXT NOT NULL DEFAULT '',
  TSEFRM TEXT NOT NULL DEFAULT '',
  NSEFRM TEXT NOT NULL DEFAULT '',
  POSFRM VARCHAR(10) NOT NULL DEFAULT '',
  FOCFRM VARCHAR(200) NOT NULL DEFAULT '',
  PASFRM VARCHAR(200) NOT NULL DEFAULT '',
  DATFRM VARCHAR(200) NOT NULL DEFAULT '',
  TECFRM TEXT NOT NULL DEFAULT '',
  ABRFRM TEXT NOT NULL DEFAULT '',
  ACIFRM TEXT NOT NULL DEFAULT '',
  AAGFRM TEXT NOT NULL DEFAULT '',
  ADGFRM TEXT NOT NULL DEFAULT '',
  FSEFRM TEXT NOT NULL DEFAULT '',
  FOAFRM TEXT NOT NULL DEFAULT '',
  FOMFRM TEXT NOT NULL DEFAULT '',
  ACLFRM TEXT NOT NULL DEFAULT '',
  CORFRM TEXT NOT NULL DEFAULT '',
  ACVFRM TEXT NOT NULL DEFAULT '',
  FOBFRM TEXT NOT NULL DEFAULT '',
  ATAFRM TEXT NOT NULL DEFAULT '',
  PA1FRM TEXT NOT NULL DEFAULT '',
  PA2FRM TEXT NOT NULL DEFAULT '',
  AVIFRM VARCHAR(200) NOT NULL DEFAULT '',
  COLFRM VARCHAR(10) NOT NULL DEFAULT '',
  COFFRM VARCHAR(10) NOT NULL DEFAULT '',
  CLLFRM VARCHAR(10) NOT NULL DEFAULT '',
  CFLFRM VARCHAR(10) NOT NULL DEFAULT '',
  CLSFRM VARCHAR(10) NOT NULL DEFAULT '',
  CFSFRM VARCHAR(10) NOT NULL DEFAULT '',
  FNOFRM VARCHAR(50) NOT NULL DEFAULT '',
  FTIFRM VARCHAR(10) NOT NULL DEFAULT '',
  FTAFRM INT NOT NULL DEFAULT 0,
  AACFRM TEXT NOT NULL DEFAULT '',
  AATFRM TEXT NOT NULL DEFAULT '',
  SEUFRM TEXT NOT NULL DEFAULT '',
  CLTFRM VARCHAR(10) NOT NULL DEFAULT '',
  CFTFRM VARCHAR(10) NOT NULL DEFAULT '',
  PRIMARY KEY (NOMFRM)
);

CREATE TABLE TXT (
  FRMTXT VARCHAR(50) NOT NULL DEFAULT '',
  NOMTXT VARCHAR(50) NOT NULL DEFAULT '',
  TABTXT INT NOT NULL DEFAULT 0,
  ORDTXT INT NOT NULL DEFAULT 0,
  TXTTXT VARCHAR(200) NOT NULL DEFAULT '',
  POXTXT INT NOT NULL DEFAULT 0,
  POYTXT INT NOT NULL DEFAULT 0,
  TAXTXT INT NOT NULL DEFAULT 0,
  TAYTXT INT NOT NULL DEFAULT 0,
  MAXTXT INT NOT NULL DEFAULT 0,
  TIPTXT VARCHAR(10) NOT NULL DEFAULT '',
  FORTXT VARCHAR(10) NOT NULL DEFAULT '',
  CARTXT VARCHAR(10) NOT NULL DEFAULT '',
  VISTXT VARCHAR(10) NOT NULL DEFAULT '',
  DEFTXT TEXT NOT NULL DEFAULT '',
  EN1TXT TEXT NOT NULL DEFAULT '',
  EN2TXT TEXT NOT NULL DEFAULT '',
  EN3TXT TEXT NOT NULL DEFAULT '',
  EN4TXT TEXT NOT NULL DEFAULT '',
  CALTXT TEXT NOT NULL DEFAULT '',
  MIVTXT VARCHAR(200) NOT NULL DEFAULT '',
  MAVTXT VARCHAR(200) NOT NULL DEFAULT '',
  OPTTXT TEXT NOT NULL DEFAULT '',
  OBLTXT VARCHAR(10) NOT NULL DEFAULT '',
  ACTTXT VARCHAR(10) NOT NULL DEFAULT '',
  BORTXT VARCHAR(10) NOT NULL DEFAULT '',
  FNOTXT VARCHAR(50) NOT NULL DEFAULT '',
  FTATXT INT NOT NULL DEFAULT 0,
  FTITXT VARCHAR(10) NOT NULL DEFAULT '',
  WI1TXT TEXT NOT NULL DEFAULT '',
  WI2TXT TEXT NOT NULL DEFAULT '',
  ACATXT TEXT NOT NULL DEFAULT '',
  ACMTXT TEXT NOT NULL DEFAULT '',
  ACETXT TEXT NOT NULL DEFAULT '',
  ACDTXT TEXT NOT NULL DEFAULT '',
  LISTXT VARCHAR(50) NOT NULL DEFAULT '',
  COLTXT VARCHAR(10) NOT NULL DEFAULT '',
  CLETXT VARCHAR(10) NOT NULL DEFAULT '',
  COFTXT VARCHAR(10) NOT NULL DEFAULT '',
  CLDTXT VARCHAR(10) NOT NULL DEFAULT '',
  CFDTXT VARCHAR(10) NOT NULL DEFAULT '',
  ANTTXT VARCHAR(200) NOT NULL DEFAULT '',
  SIGTXT VARCHAR(200) NOT NULL DEFAULT '',
  REPTXT VARCHAR(10) NOT NULL DEFAULT '',
  BUSTXT TEXT NOT NULL DEFAULT '',
  CONTXT TEXT NOT NULL DEFAULT '',
  ORTTXT INT NOT NULL DEFAULT 0,
  PRIMARY KEY (FRMTXT, NOMTXT)
);

CREATE TABLE LBL (
  FRMLBL VARCHAR(50) NOT NULL DEFAULT '',
  NOMLBL VARCHAR(50) NOT NULL DEFAULT '',
  TABLBL INT NOT NULL DEFAULT 0,
  ORDLBL INT NOT NULL DEFAULT 0,
  POXLBL INT NOT NULL DEFAULT 0,
  POYLBL INT NOT NULL DEFAULT 0,
  TAXLBL INT NOT NULL DEFAULT 0,
  TAYLBL INT NOT NULL DEFAULT 0,
  MAXLBL INT NOT NULL DEFAULT 0,
  TIPLBL VARCHAR(10) NOT NULL DEFAULT '',
  FORLBL VARCHAR(10) NOT NULL DEFAULT '',
  CARLBL VARCHAR(10) NOT NULL DEFAULT '',
  VISLBL VARCHAR(10) NOT NULL DEFAULT '',
  MODLBL VARCHAR(10) NOT NULL DEFAULT '',
  TXTLBL VARCHAR(200) NOT NULL DEFAULT '',
  ENLLBL VARCHAR(50) NOT NULL DEFAULT '',
  CALLBL TEXT NOT NULL DEFAULT '',
  FONLBL VARCHAR(10) NOT NULL DEFAULT '',
  BORLBL VARCHAR(10) NOT NULL DEFAULT '',
  AJULBL VARCHAR(10) NOT NULL DEFAULT '',
  FNOLBL VARCHAR(50) NOT NULL DEFAULT '',
  FTALBL INT NOT NULL DEFAULT 0,
  FTILBL VARCHAR(10) NOT NULL DEFAULT '',
  COLLBL VARCHAR(10) NOT NULL DEFAULT '',
  COFLBL VARCHAR(10) NOT NULL DEFAULT '',
  PRIMARY KEY (FRMLBL, NOMLBL)
);

CREATE TABLE LIS (
  FRMLIS VARCHAR(50) NOT NULL DEFAULT '',
  NOMLIS VARCHAR(50) NOT NULL DEFAULT '',
  FICLIS VARCHAR(50) NOT NULL DEFAULT '',
  ORDLIS INT NOT NULL DEFAULT 0,
  POXLIS INT NOT NULL DEFAULT 0,
  POYLIS INT NOT NULL DEFAULT 0,
  TAXLIS INT NOT NULL DEFAULT 0,
  TAYLIS INT NOT NULL DEFAULT 0,
  TABLIS INT NOT NULL DEFAULT 0,
  SELLIS TEXT NOT NULL DEFAULT '',
  CONLIS TEXT NOT NULL DEFAULT '',
  TSELIS TEXT NOT NULL DEFAULT '',
  NSELIS TEXT NOT NULL DEFAULT '',
  CARLIS VARCHAR(10) NOT NULL DEFAULT '',
  FSELIS TEXT NOT NULL DEFAULT '',
  ACCLIS TEXT NOT NULL DEFAULT '',
  FOALIS TEXT NOT NULL DEFAULT '',
  ULTLIS VARCHAR(200) NOT NULL DEFAULT '',
  ACMLIS TEXT NOT NULL DEFAULT '',
  CORLIS TEXT NOT NULL DEFAULT '',
  AACLIS TEXT NOT NULL DEFAULT '',
  ADOLIS TEXT NOT NULL DEFAULT '',
  PA1LIS TEXT NOT NULL DEFAULT '',
  PA2LIS TEXT NOT NULL DEFAULT '',
  COLLIS VARCHAR(10) NOT NULL DEFAULT '',
  COFLIS VARCHAR(10) NOT NULL DEFAULT '',
  CSLLIS VARCHAR(10) NOT NULL DEFAULT '',
  CSFLIS VARCHAR(10) NOT NULL DEFAULT '',
  AAGLIS TEXT NOT NULL DEFAULT '',
  FNOLIS VARCHAR(50) NOT NULL DEFAULT '',
  FTILIS VARCHAR(10) NOT NULL DEFAULT '',
  FTALIS INT NOT NULL DEFAULT 0,
  AANLIS TEXT NOT NULL DEFAULT '',
  BORLIS VARCHAR(10) NOT NULL DEFAULT '',
  BDALIS VARCHAR(200) NOT NULL DEFAULT '',
  INSLIS TEXT NOT NULL DEFAULT '',
  ORTLIS INT NOT NULL DEFAULT 0,
  CFTLIS VARCHAR(10) NOT NULL DEFAULT '',
  CLTLIS VARCHAR(10) NOT NULL DEFAULT '',
  PRIMARY KEY (FRMLIS, NOMLIS)
);

CREATE TABLE BOT (
  FRMBOT VARCHAR(50) NOT NULL DEFAULT '',
  NOMBOT VARCHAR(50) NOT NULL DEFAULT '',
  TABBOT INT NOT NULL DEFAULT 0,
  ORDBOT INT NOT NULL DEFAULT 0,
  POXBOT INT NOT NULL DEFAULT 0,
  POYBOT INT NOT NULL DEFAULT 0,
  TAXBOT INT NOT NULL DEFAULT 0,
  TAYBOT INT NOT NULL DEFAULT 0,
  MAXBOT INT NOT NULL DEFAULT 0,
  TIPBOT VARCHAR(10) NOT NULL DEFAULT '',
  FORBOT VARCHAR(10) NOT NULL DEFAULT '',
  CARBOT VARCHAR(10) NOT NULL DEFAULT '',
  VISBOT VARCHAR(10) NOT NULL DEFAULT '',
  MODBOT VARCHAR(10) NOT NULL DEFAULT '',
  DEFBOT TEXT NOT NULL DEFAULT '',
  ENLBOT VARCHAR(50) NOT NULL DEFAULT '',
  TXTBOT VARCHAR(200) NOT NULL DEFAULT '',
  BORBOT VARCHAR(10) NOT NULL DEFAULT '',
  IMABOT VARCHAR(200) NOT NULL DEFAULT '',
  CAMBOT TEXT NOT NULL DEFAULT '',
  ACCBOT TEXT NOT NULL DEFAULT '',
  ACTBOT VARCHAR(10) NOT NULL DEFAULT '',
  COLBOT VARCHAR(10) NOT NULL DEFAULT '',
  COFBOT VARCHAR(10) NOT NULL DEFAULT '',
  PASBOT VARCHAR(200) NOT NULL DEFAULT '',
  FNOBOT VARCHAR(50) NOT NULL DEFAULT '',
  FTIBOT VARCHAR(10) NOT NULL DEFAULT '',
  FTABOT INT NOT NULL DEFAULT 0,
  AC1BOT TEXT NOT NULL DEFAULT '',
  ORTBOT INT NOT NULL DEFAULT 0,
  PRIMARY KEY (FRMBOT, NOMBOT)
);

CREATE TABLE CUA (
  FRMCUA VARCHAR(50) NOT NULL DEFAULT '',
  NOMCUA VARCHAR(50) NOT NULL DEFAULT '',
  TXTCUA VARCHAR(200) NOT NULL DEFAULT '',
  TABCUA INT NOT NULL DEFAULT 0,
  CARCUA VARCHAR(10) NOT NULL DEFAULT '',
  POXCUA INT NOT NULL DEFAULT 0,
  POYCUA INT NOT NULL DEFAULT 0,
  TAXCUA INT NOT NULL DEFAULT 0,
  TAYCUA INT NOT NULL DEFAULT 0,
  FNOCUA VARCHAR(50) NOT NULL DEFAULT '',
  FTACUA INT NOT NULL DEFAULT 0,
  FTICUA VARCHAR(10) NOT NULL DEFAULT '',
  O01CUA VARCHAR(200) NOT NULL DEFAULT '',
  O02CUA VARCHAR(200) NOT NULL DEFAULT '',
  O03CUA VARCHAR(200) NOT NULL DEFAULT '',
  O04CUA VARCHAR(200) NOT NULL DEFAULT '',
  O05CUA VARCHAR(200) NOT NULL DEFAULT '',
  O06CUA VARCHAR(200) NOT NULL DEFAULT '',
  O07CUA VARCHAR(200) NOT NULL DEFAULT '',
  O08CUA VARCHAR(200) NOT NULL DEFAULT '',
  O09CUA VARCHAR(200) NOT NULL DEFAULT '',
  O10CUA VARCHAR(200) NOT NULL DEFAULT '',
  ACTCUA VARCHAR(10) NOT NULL DEFAULT '',
  VISCUA VARCHAR(10) NOT NULL DEFAULT '',
  PRIMARY KEY (FRMCUA, NOMCUA)
);

CREATE TABLE GRA (
  FRMGRA VARCHAR(50) NOT NULL DEFAULT '',
  LINGRA INT NOT NULL DEFAULT 0,
  TABGRA INT NOT NULL DEFAULT 0,
  GRAGRA VARCHAR(200) NOT NULL DEFAULT '',
  COLGRA VARCHAR(10) NOT NULL DEFAULT '',
  ANCGRA INT NOT NULL DEFAULT 0,
  CORGRA TEXT NOT NULL DEFAULT '',
  CARGRA VARCHAR(10) NOT NULL DEFAULT '',
  IMAGRA VARCHAR(200) NOT NULL DEFAULT '',
  PRIMARY KEY (FRMGRA, LINGRA)
);

CREATE TABLE AME (
  CODAME INT NOT NULL,
  CLIAME VARCHAR(20) NOT NULL DEFAULT '',
  USUAME VARCHAR(10) NOT NULL DEFAULT '',
  CLAAME VARCHAR(100) NOT NULL DEFAULT '',
  VALAME TEXT NOT NULL DEFAULT '',
  PRIMARY KEY (CODAME)
);

CREATE TABLE FIC (
  CODFIC VARCHAR(10) NOT NULL,
  TXTFIC VARCHAR(100) NOT NULL DEFAULT '',
  CLVFIC VARCHAR(200) NOT NULL DEFAULT '',
  PRIMARY KEY (CODFIC)
);

CREATE TABLE COL (
  FICCOL VARCHAR(10) NOT NULL,
  NOMCOL VARCHAR(30) NOT NULL,
  TXTCOL VARCHAR(100) NOT NULL DEFAULT '',
  PRIMARY KEY (FICCOL, NOMCOL)
);

-- The files the vendor publishes with its screens (CONFIGCLI, the same script; Datos.10.vb): the program's
-- executable (CARFICH ZACT7) and the listings' folders, which the update (Recibe_Braletro) writes on disk;
-- OBSFICH the file's date, yyyyMMddHHmmss. The update also copies GRA's remarks.
CREATE TABLE FICH (
  NOMFICH VARCHAR(100) NOT NULL,
  CLIFICH VARCHAR(20) NOT NULL DEFAULT '',
  CARFICH VARCHAR(100) NOT NULL DEFAULT '',
  DATFICH LONGBLOB,
  OBSFICH VARCHAR(14) NOT NULL DEFAULT '',
  PRIMARY KEY (NOMFICH, CLIFICH)
);
ALTER TABLE GRA ADD OBSGRA VARCHAR(200) NOT NULL DEFAULT '';

-- ---------------------------------------------------------------------------------------------------
-- Tables and their key columns (Clv tables; Graba and each screen's key fields come from here)

INSERT INTO FIC (CODFIC, TXTFIC, CLVFIC) VALUES
('ACU', 'Contadores', 'DRNACU'),
('AGE', 'Agentes', 'CODAGE'),
('ALM', 'Almacenes', 'CODALM'),
('ARA', 'Existencias por almacén', 'ARTARA,ALMARA,LOTARA'),
('ART', 'Artículos', 'CODART'),
('BAL', 'Balanzas', 'CODBAL'),
('CAC', 'Albaranes de clientes', 'DOCCAC,TIPCAC,NUMCAC'),
('CAR', 'Recibos de clientes', 'DOCCAR,TIPCAR,CDCCAR,NRCCAR'),
('CFC', 'Facturas de clientes', 'DOCCFC,TIPCFC,NUMCFC'),
('CFGLIS', 'Listados por usuario', 'USUCFGLIS,NOMCFGLIS'),
('CFGPRE', 'Preferencias', 'USUCFGPRE,CLACFGPRE'),
('CFGRAM', 'Tablas en memoria', 'USUCFGRAM,FICCFGRAM'),
('CFGTAR', 'Tareas programadas', 'USUCFGTAR,NOMCFGTAR'),
('CLI', 'Clientes', 'CODCLI'),
('COB', 'Cobros', 'DOCCOB,TIPCOB,CDCCOB,NRCCOB,ORDCOB'),
('CPC', 'Pedidos de clientes', 'DOCCPC,TIPCPC,NUMCPC'),
('CRC', 'Presupuestos de clientes', 'DOCCRC,TIPCRC,NUMCRC'),
('CTS', 'Registro de procesos', 'CODCTS'),
('DAC', 'Líneas de albaranes de clientes', 'DOCDAC,TIPDAC,CDCDAC,LINDAC'),
('DFC', 'Líneas de facturas de clientes', 'DOCDFC,TIPDFC,CDCDFC,LINDFC'),
('DPC', 'Líneas de pedidos de clientes', 'DOCDPC,TIPDPC,CDCDPC,LINDPC'),
('EMP', 'Empresas', 'CODEMP'),
('FAM', 'Familias', 'CODFAM'),
('FPA', 'Formas de pago', 'CODFPA'),
('OPE', 'Operarios', 'CODOPE'),
('PAR', 'Parámetros', 'USUPAR,CODPAR'),
('PRO', 'Proveedores', 'CODPRO'),
('PTOS', 'Puestos', 'NPCPTOS,CLVPTOS'),
('USU', 'Usuarios', 'CODUSU');
INSERT IGNORE INTO FIC (CODFIC, TXTFIC, CLVFIC) VALUES
('CFGTRA', 'Traspasos de datos', 'CODCFGTRA'),
('CAP', 'Albaranes de proveedores', 'DOCCAP,TIPCAP,NUMCAP'),
('DAP', 'Líneas de albaranes de proveedores', 'DOCDAP,TIPDAP,CDPDAP,LINDAP'),
('CFA', 'Órdenes de fabricación', 'DOCCFA,TIPCFA,NUMCFA'),
('DF1', 'Lo que fabrica la orden', 'DOCDF1,TIPDF1,CFADF1,LINDF1'),
('DF2', 'Lo que consume la orden', 'DOCDF2,TIPDF2,CFADF2,LINDF2'),
('DF4', 'Pasos de las órdenes', 'DOCDF4,TIPDF4,CFADF4,LINDF4'),
('WDF4', 'Pasos por cambiar', 'USUWDF4,LINWDF4'),
('CES', 'Escandallos', 'ARTCES,CLICES,TIPCES'),
('DES', 'Líneas de los escandallos', 'ARTDES,CLIDES,TIPDES,LINDES'),
('NECFAB', 'Necesidades de fabricación', 'CODNECFAB'),
('WCFADPC', 'Líneas de pedido para fabricar', 'USUWCFADPC,DOCWCFADPC,TIPWCFADPC,CDCWCFADPC,LINWCFADPC'),
('WCFAMAT', 'Materiales para fabricar', 'USUWCFAMAT,CODWCFAMAT');
INSERT INTO FIC (CODFIC, TXTFIC, CLVFIC) VALUES ('MAE', 'Cuentas contables', 'CLVMAE'), ('DEN', 'Líneas de entregas', 'NUMDEN,LINDEN'),
('DRR', 'Líneas de recepciones', 'NUMDRR,LINDRR');

-- ---------------------------------------------------------------------------------------------------
-- Screens. Positions and sizes are for a 1024 x 768 design (Resolu scales them to the screen).

-- The tool bar of the maintenance screens: FR_MANT looks these buttons up by name (Tb_Consulta,
-- Boton_Click: HER-BUS search, HER-ACE accept, HER-CAN cancel, HER-ALT add, HER-MOD modify, HER-BAJ
-- delete, HER-GRA save, HER-ENV send back, HER-PRI/ANT/SIG/ULT move, HER-IMP/IM1/IM2 print, HER-AYU help, HER-SAL leave).
CREATE TEMPORARY TABLE BARRA (NOMBOT VARCHAR(50), ORDBOT INT, POXBOT INT, TXTBOT VARCHAR(200), DEFBOT TEXT);
INSERT INTO BARRA VALUES
('HER-BUS', 1, 5, 'Buscar', 'Buscar (F4)'),
('HER-ACE', 2, 63, 'Aceptar', 'Aceptar la búsqueda (F5)'),
('HER-CAN', 3, 121, 'Cancelar', 'Cancelar'),
('HER-ALT', 4, 179, 'Altas', 'Crear (F7)'),
('HER-MOD', 5, 237, 'Modificar', 'Modificar (F9)'),
('HER-BAJ', 6, 295, 'Bajas', 'Borrar (F8)'),
('HER-GRA', 7, 353, 'Grabar', 'Grabar (F10)'),
('HER-ENV', 8, 411, 'Enviar', 'Enviar el registro a la pantalla que abrió ésta (F12)'),
('HER-PRI', 9, 469, 'Primero', 'Primer registro'),
('HER-ANT', 10, 527, 'Anterior', 'Registro anterior'),
('HER-SIG', 11, 585, 'Siguiente', 'Registro siguiente'),
('HER-ULT', 12, 643, 'Último', 'Último registro'),
('HER-IMP', 13, 701, 'Imprimir', 'Imprimir la búsqueda'),
('HER-IM1', 14, 759, 'Ficha', 'Imprimir la ficha'),
('HER-IM2', 15, 817, 'Informes', 'Otros informes'),
('HER-AYU', 16, 875, 'Ayuda', 'Ayuda (F1)'),
('HER-SAL', 17, 933, 'Salir', 'Salir (Esc)');

-- PRINCIPAL: the main screen, one button per screen of the program's jobs (ENLBOT opens it). Its buttons
-- stand in rows 56 apart, 50 high: a text longer than the button's width reads on two lines under Mono.
INSERT INTO FRM (NOMFRM, TITFRM, TAXFRM, TAYFRM, POSFRM, LISFRM) VALUES ('PRINCIPAL', 'Prinerex', 1000, 700, '1', 'N');
INSERT INTO LBL (FRMLBL, NOMLBL, ORDLBL, POXLBL, POYLBL, TAXLBL, TAYLBL, TXTLBL, CARLBL, FTALBL) VALUES
('PRINCIPAL', 'TITULO', 1, 40, 20, 900, 40, 'Menú principal', 'S', 16);
INSERT INTO BOT (FRMBOT, NOMBOT, ORDBOT, POXBOT, POYBOT, TAXBOT, TAYBOT, TXTBOT, DEFBOT, ENLBOT, CARBOT) VALUES
('PRINCIPAL', 'ARTICULOS', 1, 40, 75, 175, 50, 'Artículos', 'Mantenimiento de artículos', 'M-ART', 'S'),
('PRINCIPAL', 'CLIENTES', 2, 225, 75, 175, 50, 'Clientes', 'Mantenimiento de clientes', 'M-CLI', 'S'),
('PRINCIPAL', 'PROVEEDORES', 3, 410, 75, 175, 50, 'Proveedores', 'Mantenimiento de proveedores', 'M-PRO', 'S'),
('PRINCIPAL', 'PARAMETROS', 4, 595, 75, 175, 50, 'Parámetros', 'Parámetros de la empresa', 'M-PAR', 'S'),
('PRINCIPAL', 'ALBARANES', 5, 40, 131, 175, 50, 'Albaranes de clientes', 'Albaranes de venta con sus líneas', 'M-CAC', 'S'),
('PRINCIPAL', 'TPV', 6, 225, 131, 175, 50, 'Punto de venta', 'Venta en el TPV', 'TPV-TAC', 'S'),
('PRINCIPAL', 'TAREAS', 7, 780, 75, 175, 50, 'Tareas programadas', 'Tareas que el programa lanza solo', 'M-CFGTAR', 'S'),
('PRINCIPAL', 'ACERCADE', 8, 225, 355, 175, 50, 'Acerca de', 'Versión de la base de datos y datos de la sesión', 'U-ACERCADE', 'S'),
('PRINCIPAL', 'HER-SAL', 9, 800, 600, 120, 50, 'Salir', 'Salir de Prinerex', '', 'S');

-- M-ART: articles. Tab 1 the list (SELFRM/NSEFRM/TSEFRM: columns, titles, widths), tab 2 the record.
INSERT INTO FRM (NOMFRM, TITFRM, FICFRM, FI1FRM, FI2FRM, TAXFRM, TAYFRM, TABFRM, TAAFRM, PTXFRM, PTYFRM, TTXFRM, TTYFRM,
  TIPFRM, T00FRM, T01FRM, LISFRM, TALFRM, PLXFRM, PLYFRM, TLXFRM, TLYFRM, SELFRM, NSEFRM, TSEFRM, CORFRM, POSFRM) VALUES
('M-ART', 'Artículos', 'ART', 'artículo', 'artículos', 1000, 700, 2, 1, 5, 5, 985, 560,
  'M', 'Lista', 'Ficha', 'S', 1, 5, 5, 965, 520,
  'CODART|DESART|FAMART|PV1ART|IVAART|EANART', 'Código|Descripción|Familia|P.V.P.|IVA|Código de barras', '120|400|70|100|50|150', 'CODART', '1');
INSERT INTO TXT (FRMTXT, NOMTXT, TABTXT, ORDTXT, TXTTXT, POXTXT, POYTXT, TAXTXT, TAYTXT, MAXTXT, TIPTXT, FORTXT, CARTXT) VALUES
('M-ART', 'CODART', 2, 1, 'Código del artículo', 200, 30, 150, 25, 15, 'A', 'M', 'S'),
('M-ART', 'DESART', 2, 2, 'Descripción', 200, 65, 500, 25, 50, 'A', 'M', 'S'),
('M-ART', 'FAMART', 2, 3, 'Familia', 200, 100, 80, 25, 4, 'N', '0', 'S'),
('M-ART', 'PV1ART', 2, 4, 'Precio de venta', 200, 135, 120, 25, 12, 'N', '2', 'S'),
('M-ART', 'IVAART', 2, 5, 'Tipo de IVA (1, 2 o 3)', 200, 170, 40, 25, 1, 'A', 'M', 'S'),
('M-ART', 'EANART', 2, 6, 'Código de barras', 200, 205, 200, 25, 20, 'A', 'M', 'S'),
('M-ART', 'UPCART', 2, 7, 'Último precio de compra', 200, 240, 120, 25, 12, 'N', '2', 'S'),
('M-ART', 'PROART', 2, 8, 'Proveedor', 200, 275, 80, 25, 6, 'N', '0', 'S');
INSERT INTO LBL (FRMLBL, NOMLBL, TABLBL, ORDLBL, POXLBL, POYLBL, TAXLBL, TAYLBL, TXTLBL, CARLBL) VALUES
('M-ART', 'L_CODART', 2, 1, 20, 30, 170, 25, 'Código', 'S'),
('M-ART', 'L_DESART', 2, 2, 20, 65, 170, 25, 'Descripción', 'S'),
('M-ART', 'L_FAMART', 2, 3, 20, 100, 170, 25, 'Familia', 'S'),
('M-ART', 'L_PV1ART', 2, 4, 20, 135, 170, 25, 'P.V.P.', 'S'),
('M-ART', 'L_IVAART', 2, 5, 20, 170, 170, 25, 'IVA', 'S'),
('M-ART', 'L_EANART', 2, 6, 20, 205, 170, 25, 'Código de barras', 'S'),
('M-ART', 'L_UPCART', 2, 7, 20, 240, 170, 25, 'Último precio compra', 'S'),
('M-ART', 'L_PROART', 2, 8, 20, 275, 170, 25, 'Proveedor', 'S');
INSERT INTO BOT (FRMBOT, NOMBOT, TABBOT, ORDBOT, POXBOT, POYBOT, TAXBOT, TAYBOT, TXTBOT, DEFBOT, CARBOT, FNOBOT, FTABOT)
  SELECT 'M-ART', NOMBOT, 0, ORDBOT, POXBOT, 575, 55, 40, TXTBOT, DEFBOT, 'S', 'Arial', 8 FROM BARRA;

-- M-CLI: customers.
INSERT INTO FRM (NOMFRM, TITFRM, FICFRM, FI1FRM, FI2FRM, TAXFRM, TAYFRM, TABFRM, TAAFRM, PTXFRM, PTYFRM, TTXFRM, TTYFRM,
  TIPFRM, T00FRM, T01FRM, LISFRM, TALFRM, PLXFRM, PLYFRM, TLXFRM, TLYFRM, SELFRM, NSEFRM, TSEFRM, CORFRM, POSFRM) VALUES
('M-CLI', 'Clientes', 'CLI', 'cliente', 'clientes', 1000, 700, 2, 1, 5, 5, 985, 560,
  'M', 'Lista', 'Ficha', 'S', 1, 5, 5, 965, 520,
  'CODCLI|NOMCLI|RZSCLI|CIFCLI|POBCLI|TELCLI', 'Código|Nombre|Razón social|NIF|Población|Teléfono', '70|220|250|110|150|120', 'CODCLI', '1');
INSERT INTO TXT (FRMTXT, NOMTXT, TABTXT, ORDTXT, TXTTXT, POXTXT, POYTXT, TAXTXT, TAYTXT, MAXTXT, TIPTXT, FORTXT, CARTXT) VALUES
('M-CLI', 'CODCLI', 2, 1, 'Código del cliente', 200, 30, 100, 25, 6, 'N', '0', 'S'),
('M-CLI', 'NOMCLI', 2, 2, 'Nombre comercial', 200, 65, 500, 25, 50, 'A', 'M', 'S'),
('M-CLI', 'RZSCLI', 2, 3, 'Razón social', 200, 100, 500, 25, 50, 'A', 'M', 'S'),
('M-CLI', 'CIFCLI', 2, 4, 'NIF', 200, 135, 200, 25, 20, 'A', 'M', 'S'),
('M-CLI', 'DIRCLI', 2, 5, 'Dirección', 200, 170, 500, 25, 100, 'A', 'M', 'S'),
('M-CLI', 'POBCLI', 2, 6, 'Población', 200, 205, 300, 25, 35, 'A', 'M', 'S'),
('M-CLI', 'CPOCLI', 2, 7, 'Código postal', 200, 240, 100, 25, 8, 'A', 'M', 'S'),
('M-CLI', 'PROCLI', 2, 8, 'Provincia', 200, 275, 300, 25, 35, 'A', 'M', 'S'),
('M-CLI', 'TELCLI', 2, 9, 'Teléfono', 200, 310, 200, 25, 30, 'A', 'M', 'S'),
('M-CLI', 'EMACLI', 2, 10, 'Correo electrónico', 200, 345, 400, 25, 150, 'A', '', 'S'),
('M-CLI', 'FPACLI', 2, 11, 'Forma de pago', 200, 380, 80, 25, 4, 'N', '0', 'S'),
('M-CLI', 'AGECLI', 2, 12, 'Agente', 200, 415, 80, 25, 4, 'N', '0', 'S'),
('M-CLI', 'IVACLI', 2, 13, 'Lleva IVA (S/N)', 200, 450, 40, 25, 1, 'A', 'M', 'S'),
('M-CLI', 'REQCLI', 2, 14, 'Recargo de equivalencia (S/N)', 200, 485, 40, 25, 1, 'A', 'M', 'S'),
('M-CLI', 'BLQCLI', 2, 15, 'Bloqueado (S/N)', 200, 520, 40, 25, 1, 'A', 'M', 'S');
INSERT INTO LBL (FRMLBL, NOMLBL, TABLBL, ORDLBL, POXLBL, POYLBL, TAXLBL, TAYLBL, TXTLBL, CARLBL)
  SELECT 'M-CLI', CONCAT('L_', NOMTXT), 2, ORDTXT, 20, POYTXT, 170, 25, TXTTXT, 'S' FROM TXT WHERE FRMTXT = 'M-CLI';
INSERT INTO BOT (FRMBOT, NOMBOT, TABBOT, ORDBOT, POXBOT, POYBOT, TAXBOT, TAYBOT, TXTBOT, DEFBOT, CARBOT, FNOBOT, FTABOT)
  SELECT 'M-CLI', NOMBOT, 0, ORDBOT, POXBOT, 575, 55, 40, TXTBOT, DEFBOT, 'S', 'Arial', 8 FROM BARRA;

-- M-PRO: suppliers.
INSERT INTO FRM (NOMFRM, TITFRM, FICFRM, FI1FRM, FI2FRM, TAXFRM, TAYFRM, TABFRM, TAAFRM, PTXFRM, PTYFRM, TTXFRM, TTYFRM,
  TIPFRM, T00FRM, T01FRM, LISFRM, TALFRM, PLXFRM, PLYFRM, TLXFRM, TLYFRM, SELFRM, NSEFRM, TSEFRM, CORFRM, POSFRM) VALUES
('M-PRO', 'Proveedores', 'PRO', 'proveedor', 'proveedores', 1000, 700, 2, 1, 5, 5, 985, 560,
  'M', 'Lista', 'Ficha', 'S', 1, 5, 5, 965, 520,
  'CODPRO|NOMPRO|RZSPRO|CIFPRO|POBPRO|TELPRO', 'Código|Nombre|Razón social|NIF|Población|Teléfono', '70|220|250|110|150|120', 'CODPRO', '1');
INSERT INTO TXT (FRMTXT, NOMTXT, TABTXT, ORDTXT, TXTTXT, POXTXT, POYTXT, TAXTXT, TAYTXT, MAXTXT, TIPTXT, FORTXT, CARTXT) VALUES
('M-PRO', 'CODPRO', 2, 1, 'Código del proveedor', 200, 30, 100, 25, 6, 'N', '0', 'S'),
('M-PRO', 'NOMPRO', 2, 2, 'Nombre comercial', 200, 65, 500, 25, 50, 'A', 'M', 'S'),
('M-PRO', 'RZSPRO', 2, 3, 'Razón social', 200, 100, 500, 25, 50, 'A', 'M', 'S'),
('M-PRO', 'CIFPRO', 2, 4, 'NIF', 200, 135, 200, 25, 20, 'A', 'M', 'S'),
('M-PRO', 'DIRPRO', 2, 5, 'Dirección', 200, 170, 500, 25, 100, 'A', 'M', 'S'),
('M-PRO', 'POBPRO', 2, 6, 'Población', 200, 205, 300, 25, 35, 'A', 'M', 'S'),
('M-PRO', 'CPOPRO', 2, 7, 'Código postal', 200, 240, 100, 25, 8, 'A', 'M', 'S'),
('M-PRO', 'PROPRO', 2, 8, 'Provincia', 200, 275, 300, 25, 35, 'A', 'M', 'S'),
('M-PRO', 'TELPRO', 2, 9, 'Teléfono', 200, 310, 200, 25, 30, 'A', 'M', 'S'),
('M-PRO', 'EMAPRO', 2, 10, 'Correo electrónico', 200, 345, 400, 25, 150, 'A', '', 'S'),
('M-PRO', 'FPAPRO', 2, 11, 'Forma de pago', 200, 380, 80, 25, 4, 'N', '0', 'S'),
('M-PRO', 'BLQPRO', 2, 12, 'Bloqueado (S/N)', 200, 415, 40, 25, 1, 'A', 'M', 'S');
INSERT INTO LBL (FRMLBL, NOMLBL, TABLBL, ORDLBL, POXLBL, POYLBL, TAXLBL, TAYLBL, TXTLBL, CARLBL)
  SELECT 'M-PRO', CONCAT('L_', NOMTXT), 2, ORDTXT, 20, POYTXT, 170, 25, TXTTXT, 'S' FROM TXT WHERE FRMTXT = 'M-PRO';
INSERT INTO BOT (FRMBOT, NOMBOT, TABBOT, ORDBOT, POXBOT, POYBOT, TAXBOT, TAYBOT, TXTBOT, DEFBOT, CARBOT, FNOBOT, FTABOT)
  SELECT 'M-PRO', NOMBOT, 0, ORDBOT, POXBOT, 575, 55, 40, TXTBOT, DEFBOT, 'S', 'Arial', 8 FROM BARRA;

-- M-PAR: parameters, the list and the record on one tab (FR_MANT handles M-PAR's texts on tab 1).
INSERT INTO FRM (NOMFRM, TITFRM, FICFRM, FI1FRM, FI2FRM, TAXFRM, TAYFRM, TABFRM, TAAFRM, PTXFRM, PTYFRM, TTXFRM, TTYFRM,
  TIPFRM, T00FRM, LISFRM, TALFRM, PLXFRM, PLYFRM, TLXFRM, TLYFRM, SELFRM, NSEFRM, TSEFRM, CORFRM, POSFRM) VALUES
('M-PAR', 'Parámetros', 'PAR', 'parámetro', 'parámetros', 1000, 700, 1, 1, 5, 5, 985, 560,
  'M', 'Parámetros', 'S', 1, 5, 5, 965, 320,
  'USUPAR|CODPAR|NOMPAR|VALPAR|CATPAR', 'Usuario|Parámetro|Descripción|Valor|Categoría', '90|130|420|220|80', 'CATPAR,CODPAR_ESP', '1');
INSERT INTO TXT (FRMTXT, NOMTXT, TABTXT, ORDTXT, TXTTXT, POXTXT, POYTXT, TAXTXT, TAYTXT, MAXTXT, TIPTXT, FORTXT, CARTXT) VALUES
('M-PAR', 'USUPAR', 1, 1, 'Usuario o grupo (XTODOS: todos)', 150, 345, 120, 25, 10, 'A', 'M', 'S'),
('M-PAR', 'CODPAR', 1, 2, 'Código del parámetro', 150, 380, 200, 25, 20, 'A', 'M', 'S'),
('M-PAR', 'NOMPAR', 1, 3, 'Descripción', 150, 415, 600, 25, 150, 'A', '', 'S'),
('M-PAR', 'VALPAR', 1, 4, 'Valor', 150, 450, 600, 25, 300, 'A', '', 'S'),
('M-PAR', 'CATPAR', 1, 5, 'Categoría', 150, 485, 100, 25, 5, 'A', 'M', 'S');
INSERT INTO LBL (FRMLBL, NOMLBL, TABLBL, ORDLBL, POXLBL, POYLBL, TAXLBL, TAYLBL, TXTLBL, CARLBL) VALUES
('M-PAR', 'L_USUPAR', 1, 1, 20, 345, 120, 25, 'Usuario', 'S'),
('M-PAR', 'L_CODPAR', 1, 2, 20, 380, 120, 25, 'Parámetro', 'S'),
('M-PAR', 'L_NOMPAR', 1, 3, 20, 415, 120, 25, 'Descripción', 'S'),
('M-PAR', 'L_VALPAR', 1, 4, 20, 450, 120, 25, 'Valor', 'S'),
('M-PAR', 'L_CATPAR', 1, 5, 20, 485, 120, 25, 'Categoría', 'S');
INSERT INTO BOT (FRMBOT, NOMBOT, TABBOT, ORDBOT, POXBOT, POYBOT, TAXBOT, TAYBOT, TXTBOT, DEFBOT, CARBOT, FNOBOT, FTABOT)
  SELECT 'M-PAR', NOMBOT, 0, ORDBOT, POXBOT, 575, 55, 40, TXTBOT, DEFBOT, 'S', 'Arial', 8 FROM BARRA;

-- M-CAC: customer delivery notes, with their lines (grid DAC on the record's tab: CONLIS pairs each
-- line column with the header field it takes its value from; the LISTXT DAC texts edit a line).
INSERT INTO FRM (NOMFRM, TITFRM, FICFRM, FI1FRM, FI2FRM, TAXFRM, TAYFRM, TABFRM, TAAFRM, PTXFRM, PTYFRM, TTXFRM, TTYFRM,
  TIPFRM, T00FRM, T01FRM, LISFRM, TALFRM, PLXFRM, PLYFRM, TLXFRM, TLYFRM, SELFRM, NSEFRM, TSEFRM, CORFRM, POSFRM, ADGFRM) VALUES
('M-CAC', 'Albaranes de clientes', 'CAC', 'albarán', 'albaranes', 1000, 700, 2, 1, 5, 5, 985, 560,
  'M', 'Lista', 'Albarán', 'S', 1, 5, 5, 965, 520,
  'DOCCAC|TIPCAC|NUMCAC|FECCAC|CLICAC|ESTCAC|TOTCAC', 'Doc.|Tipo|Número|Fecha|Cliente|Estado|Total', '60|50|90|110|80|60|110', 'DOCCAC,TIPCAC,NUMCAC', '1',
  '(FUN-ASIGNACION=TOTCAC|(FUN-TOTALESDO1=E|@DOCCAC|@TIPCAC|@NUMCAC))');
INSERT INTO TXT (FRMTXT, NOMTXT, TABTXT, ORDTXT, TXTTXT, POXTXT, POYTXT, TAXTXT, TAYTXT, MAXTXT, TIPTXT, FORTXT, CARTXT, DEFTXT, LISTXT, VISTXT) VALUES
('M-CAC', 'DOCCAC', 2, 1, 'Documento (ALB albarán, TIC ticket)', 120, 20, 60, 25, 3, 'A', 'M', 'S', 'ALB', '', ''),
('M-CAC', 'TIPCAC', 2, 2, 'Tipo', 250, 20, 40, 25, 1, 'A', 'M', 'S', '0', '', ''),
('M-CAC', 'NUMCAC', 2, 3, 'Número', 380, 20, 100, 25, 7, 'N', '0', 'S', '(FUN-CALCOPERAC=(FUN-CALCULAMAX=CAC|NUMCAC|DOCCAC = ''@DOCCAC'' AND TIPCAC = ''@TIPCAC'')|+|1)', '', ''),
('M-CAC', 'FECCAC', 2, 4, 'Fecha', 580, 20, 120, 25, 10, 'F', '', 'S', '!HOY', '', ''),
('M-CAC', 'CLICAC', 2, 5, 'Cliente', 120, 55, 80, 25, 6, 'N', '0', 'S', '', '', ''),
('M-CAC', 'FPACAC', 2, 6, 'Forma de pago', 380, 55, 60, 25, 4, 'N', '0', 'S', '1', '', ''),
('M-CAC', 'AGECAC', 2, 7, 'Agente', 580, 55, 60, 25, 4, 'N', '0', 'S', '1', '', ''),
('M-CAC', 'DIECAC', 2, 8, 'Dirección de entrega', 780, 55, 60, 25, 4, 'N', '0', 'S', '1', '', ''),
('M-CAC', 'ESTCAC', 2, 9, 'Estado (P pendiente, X facturado)', 120, 90, 40, 25, 1, 'A', 'M', 'S', 'P', '', ''),
('M-CAC', 'TOTCAC', 2, 10, 'Total', 780, 90, 120, 25, 12, 'N', '2', 'S', '', '', ''),
('M-CAC', 'DOCDAC', 2, 11, 'Documento de la línea', 10, 10, 10, 10, 3, 'A', 'M', 'S', '@DOCCAC', 'DAC', 'N'),
('M-CAC', 'TIPDAC', 2, 12, 'Tipo de la línea', 10, 10, 10, 10, 1, 'A', 'M', 'S', '@TIPCAC', 'DAC', 'N'),
('M-CAC', 'CDCDAC', 2, 13, 'Número de la línea', 10, 10, 10, 10, 7, 'N', '0', 'S', '@NUMCAC', 'DAC', 'N'),
('M-CAC', 'LINDAC', 2, 14, 'Línea', 20, 495, 50, 25, 4, 'N', '0', 'S', '', 'DAC', ''),
('M-CAC', 'CODDAC', 2, 15, 'Artículo', 80, 495, 120, 25, 15, 'A', 'M', 'S', '', 'DAC', ''),
('M-CAC', 'DESDAC', 2, 16, 'Descripción', 210, 495, 350, 25, 50, 'A', 'M', 'S', '', 'DAC', ''),
('M-CAC', 'CANDAC', 2, 17, 'Cantidad', 570, 495, 90, 25, 10, 'N', '3', 'S', '', 'DAC', ''),
('M-CAC', 'PREDAC', 2, 18, 'Precio', 670, 495, 100, 25, 12, 'N', '2', 'S', '', 'DAC', ''),
('M-CAC', 'TOTDAC', 2, 19, 'Importe', 780, 495, 120, 25, 12, 'N', '2', 'S', '', 'DAC', '');
INSERT INTO LBL (FRMLBL, NOMLBL, TABLBL, ORDLBL, POXLBL, POYLBL, TAXLBL, TAYLBL, TXTLBL, CARLBL) VALUES
('M-CAC', 'L_DOCCAC', 2, 1, 20, 20, 95, 25, 'Documento', 'S'),
('M-CAC', 'L_TIPCAC', 2, 2, 190, 20, 55, 25, 'Tipo', 'S'),
('M-CAC', 'L_NUMCAC', 2, 3, 300, 20, 75, 25, 'Número', 'S'),
('M-CAC', 'L_FECCAC', 2, 4, 500, 20, 75, 25, 'Fecha', 'S'),
('M-CAC', 'L_CLICAC', 2, 5, 20, 55, 95, 25, 'Cliente', 'S'),
('M-CAC', 'L_FPACAC', 2, 6, 250, 55, 125, 25, 'Forma de pago', 'S'),
('M-CAC', 'L_AGECAC', 2, 7, 500, 55, 75, 25, 'Agente', 'S'),
('M-CAC', 'L_DIECAC', 2, 8, 660, 55, 115, 25, 'Dir. entrega', 'S'),
('M-CAC', 'L_ESTCAC', 2, 9, 20, 90, 95, 25, 'Estado', 'S'),
('M-CAC', 'L_TOTCAC', 2, 10, 660, 90, 115, 25, 'Total', 'S');
-- A new line takes the next line number (AANLIS), a line is saved with its amount (AAGLIS) and after
-- it the header totals are recomputed from the lines (ACMLIS; ADGFRM after the header is saved).
INSERT INTO LIS (FRMLIS, NOMLIS, FICLIS, ORDLIS, POXLIS, POYLIS, TAXLIS, TAYLIS, TABLIS, SELLIS, NSELIS, TSELIS, CONLIS, CORLIS, CARLIS, ULTLIS,
  AANLIS, AAGLIS, ACMLIS) VALUES
('M-CAC', 'DAC', 'DAC', 1, 10, 125, 950, 360, 2,
  'DOCDAC|TIPDAC|CDCDAC|LINDAC|CODDAC|DESDAC|CANDAC|PREDAC|TOTDAC', 'Doc.|Tipo|Número|Línea|Artículo|Descripción|Cantidad|Precio|Importe',
  '0|0|0|50|120|350|90|100|120', 'DOCDAC|''@DOCCAC''|TIPDAC|''@TIPCAC''|CDCDAC|@NUMCAC', 'LINDAC', 'S', 'TOTDAC',
  '(FUN-ASIGNACION=LINDAC|(FUN-CALCOPERAC=(FUN-CALCMAXLIN=DAC|LINDAC)|+|1))', '(FUN-ASIGNACION=TOTDAC|(FUN-CALCOPERAC=@CANDAC|*|@PREDAC))',
  '(FUN-ASIGNACION=TOTCAC|(FUN-TOTALESDO1=E|@DOCCAC|@TIPCAC|@NUMCAC))');
INSERT INTO BOT (FRMBOT, NOMBOT, TABBOT, ORDBOT, POXBOT, POYBOT, TAXBOT, TAYBOT, TXTBOT, DEFBOT, CARBOT, FNOBOT, FTABOT)
  SELECT 'M-CAC', NOMBOT, 0, ORDBOT, POXBOT, 575, 55, 40, TXTBOT, DEFBOT, 'S', 'Arial', 8 FROM BARRA;
-- The customer is looked up on M-CLI, which sends its CODCLI back into CLICAC (HER-ENV, F12).
INSERT INTO BOT (FRMBOT, NOMBOT, TABBOT, ORDBOT, POXBOT, POYBOT, TAXBOT, TAYBOT, TXTBOT, DEFBOT, CARBOT, ENLBOT, CAMBOT) VALUES
('M-CAC', 'CLIENTE', 2, 18, 205, 55, 90, 25, 'Clientes', 'Elegir el cliente en la lista de clientes (F12 lo devuelve)', 'S', 'M-CLI', 'CLICAC|CODCLI');

-- TPV-TAC: the point of sale, by touch (TpvTac_Inicio builds its buttons from the grids FAM, ART and USU
-- and the TPVTACnnn parameters: families, their articles and the employees). An article's button
-- fills the line texts and adds the line (FUN-TAC-LINDAC); a code typed in CODDAC does the same on
-- Enter, and must be an article (EN1TXT). The first line opens the ticket (TIC, counter 2); Cobrar
-- collects it (FUN-TAC-COBCAC). The hidden texts are those the buttons' scripts fill.
INSERT INTO FRM (NOMFRM, TITFRM, FICFRM, FI1FRM, FI2FRM, TAXFRM, TAYFRM, TABFRM, TAAFRM, PTXFRM, PTYFRM, TTXFRM, TTYFRM,
  TIPFRM, T00FRM, T01FRM, LISFRM, POSFRM) VALUES
('TPV-TAC', 'Punto de venta', '', 'ticket', 'tickets', 1000, 700, 1, 1, 5, 5, 985, 560, 'U', 'Venta', '', 'N', '1');
INSERT INTO TXT (FRMTXT, NOMTXT, TABTXT, ORDTXT, TXTTXT, POXTXT, POYTXT, TAXTXT, TAYTXT, MAXTXT, TIPTXT, FORTXT, CARTXT, DEFTXT, LISTXT, VISTXT) VALUES
('TPV-TAC', 'NUMCAC', 1, 1, 'Número de ticket', 10, 380, 100, 40, 7, 'N', '0', 'S', '', '', ''),
('TPV-TAC', 'CANTIDAD', 1, 3, 'Cantidad a vender', 400, 380, 100, 40, 10, 'N', '3', 'S', '1', '', ''),
('TPV-TAC', 'TOTCAC', 1, 4, 'Total del ticket', 520, 380, 150, 40, 12, 'N', '2', 'S', '', '', ''),
('TPV-TAC', 'DOCCAC', 1, 5, 'Documento', 10, 10, 10, 10, 3, 'A', 'M', 'S', 'TIC', '', 'N'),
('TPV-TAC', 'TIPCAC', 1, 6, 'Tipo', 10, 10, 10, 10, 1, 'A', 'M', 'S', '0', '', 'N'),
('TPV-TAC', 'FECCAC', 1, 7, 'Fecha', 10, 10, 10, 10, 10, 'F', '', 'S', '!HOY', '', 'N'),
('TPV-TAC', 'CLICAC', 1, 8, 'Cliente', 10, 10, 10, 10, 6, 'N', '0', 'S', '1', '', 'N'),
('TPV-TAC', 'FPACAC', 1, 9, 'Forma de pago', 10, 10, 10, 10, 4, 'N', '0', 'S', '1', '', 'N'),
('TPV-TAC', 'AGECAC', 1, 10, 'Agente', 10, 10, 10, 10, 4, 'N', '0', 'S', '1', '', 'N'),
('TPV-TAC', 'ESTCAC', 1, 11, 'Estado', 10, 10, 10, 10, 1, 'A', 'M', 'S', 'P', '', 'N'),
('TPV-TAC', 'IVACAC', 1, 12, 'Precios con IVA', 10, 10, 10, 10, 1, 'A', 'M', 'S', 'I', '', 'N'),
('TPV-TAC', 'EMPCAC', 1, 13, 'Empleado', 10, 10, 10, 10, 8, 'A', 'M', 'S', '', '', 'N'),
('TPV-TAC', 'CAJCAC', 1, 14, 'Caja', 10, 10, 10, 10, 4, 'N', '0', 'S', '', '', 'N'),
('TPV-TAC', 'NOMUSU', 1, 15, 'Nombre del empleado', 10, 10, 10, 10, 50, 'A', 'M', 'S', '', '', 'N'),
('TPV-TAC', 'OPERACION', 1, 16, 'Operación', 10, 10, 10, 10, 50, 'A', 'M', 'S', '', '', 'N'),
('TPV-TAC', 'WFAM', 1, 17, 'Familia elegida', 10, 10, 10, 10, 7, 'N', '0', 'S', '', '', 'N'),
('TPV-TAC', 'TARMESA', 1, 18, 'Tarifa', 10, 10, 10, 10, 1, 'N', '0', 'S', '1', '', 'N'),
('TPV-TAC', 'FAMART', 1, 19, 'Familia del artículo', 10, 10, 10, 10, 7, 'N', '0', 'S', '', '', 'N'),
('TPV-TAC', 'PV1ART', 1, 20, 'Precio 1', 10, 10, 10, 10, 12, 'N', '2', 'S', '', '', 'N'),
('TPV-TAC', 'PV2ART', 1, 21, 'Precio 2', 10, 10, 10, 10, 12, 'N', '2', 'S', '', '', 'N'),
('TPV-TAC', 'PV3ART', 1, 22, 'Precio 3', 10, 10, 10, 10, 12, 'N', '2', 'S', '', '', 'N'),
('TPV-TAC', 'PV4ART', 1, 23, 'Precio 4', 10, 10, 10, 10, 12, 'N', '2', 'S', '', '', 'N'),
('TPV-TAC', 'PV5ART', 1, 24, 'Precio 5', 10, 10, 10, 10, 12, 'N', '2', 'S', '', '', 'N'),
('TPV-TAC', 'PV6ART', 1, 25, 'Precio 6', 10, 10, 10, 10, 12, 'N', '2', 'S', '', '', 'N'),
('TPV-TAC', 'PESART', 1, 26, 'Peso del artículo', 10, 10, 10, 10, 12, 'N', '3', 'S', '', '', 'N'),
('TPV-TAC', 'PE1ART', 1, 27, 'Peso 1 del artículo', 10, 10, 10, 10, 12, 'N', '3', 'S', '', '', 'N'),
('TPV-TAC', 'GLOART', 1, 28, 'Lotes', 10, 10, 10, 10, 1, 'A', 'M', 'S', '', '', 'N'),
('TPV-TAC', 'TE1ART', 1, 29, 'Texto del artículo', 10, 10, 10, 10, 65, 'A', 'M', 'S', '', '', 'N'),
('TPV-TAC', 'AGRSNART', 1, 30, 'Agrupa artículos', 10, 10, 10, 10, 1, 'A', 'M', 'S', '', '', 'N'),
('TPV-TAC', 'BOTINIFAM', 1, 31, 'Primer botón de familia', 10, 10, 10, 10, 5, 'N', '0', 'S', '', '', 'N'),
('TPV-TAC', 'BOTFINFAM', 1, 32, 'Último botón de familia', 10, 10, 10, 10, 5, 'N', '0', 'S', '', '', 'N'),
('TPV-TAC', 'BOTINIUSU', 1, 33, 'Primer botón de empleado', 10, 10, 10, 10, 5, 'N', '0', 'S', '', '', 'N'),
('TPV-TAC', 'BOTFINUSU', 1, 34, 'Último botón de empleado', 10, 10, 10, 10, 5, 'N', '0', 'S', '', '', 'N'),
('TPV-TAC', 'DOCDAC', 1, 35, 'Documento de la línea', 10, 10, 10, 10, 3, 'A', 'M', 'S', '@DOCCAC', 'DAC', 'N'),
('TPV-TAC', 'TIPDAC', 1, 36, 'Tipo de la línea', 10, 10, 10, 10, 1, 'A', 'M', 'S', '@TIPCAC', 'DAC', 'N'),
('TPV-TAC', 'CDCDAC', 1, 37, 'Ticket de la línea', 10, 10, 10, 10, 7, 'N', '0', 'S', '@NUMCAC', 'DAC', 'N'),
('TPV-TAC', 'LINDAC', 1, 38, 'Línea', 10, 10, 10, 10, 4, 'N', '0', 'S', '', 'DAC', 'N'),
('TPV-TAC', 'DESDAC', 1, 40, 'Descripción de la línea', 10, 10, 10, 10, 50, 'A', 'M', 'S', '', 'DAC', 'N'),
('TPV-TAC', 'KOUDAC', 1, 41, 'Venta por kilos (K) o unidades', 10, 10, 10, 10, 1, 'A', 'M', 'S', '', 'DAC', 'N'),
('TPV-TAC', 'CANDAC', 1, 42, 'Cantidad de la línea', 10, 10, 10, 10, 10, 'N', '3', 'S', '', 'DAC', 'N'),
('TPV-TAC', 'PESDAC', 1, 43, 'Peso de la línea', 10, 10, 10, 10, 10, 'N', '3', 'S', '', 'DAC', 'N'),
('TPV-TAC', 'PREDAC', 1, 44, 'Precio de la línea', 10, 10, 10, 10, 12, 'N', '2', 'S', '', 'DAC', 'N'),
('TPV-TAC', 'TOTDAC', 1, 45, 'Importe de la línea', 10, 10, 10, 10, 12, 'N', '2', 'S', '', 'DAC', 'N'),
('TPV-TAC', 'CODFAM', 1, 46, 'Familia', 10, 10, 10, 10, 7, 'N', '0', 'S', '', 'FAM', 'N'),
('TPV-TAC', 'NOMFAM', 1, 47, 'Nombre de la familia', 10, 10, 10, 10, 50, 'A', 'M', 'S', '', 'FAM', 'N'),
('TPV-TAC', 'CODART', 1, 48, 'Artículo', 10, 10, 10, 10, 15, 'A', 'M', 'S', '', 'ART', 'N'),
('TPV-TAC', 'DESART', 1, 49, 'Descripción del artículo', 10, 10, 10, 10, 50, 'A', 'M', 'S', '', 'ART', 'N');
INSERT INTO TXT (FRMTXT, NOMTXT, TABTXT, ORDTXT, TXTTXT, POXTXT, POYTXT, TAXTXT, TAYTXT, MAXTXT, TIPTXT, FORTXT, CARTXT, LISTXT, EN1TXT, EN2TXT, ACDTXT) VALUES
('TPV-TAC', 'CODDAC', 1, 2, 'Código de artículo', 240, 380, 150, 40, 15, 'A', 'M', 'S', 'DAC', '(CODART)', '(DESDAC=DESART|PREDAC=PV1ART|KOUDAC=KOUART)', '(FUN-TAC-LINDAC=)');
INSERT INTO LBL (FRMLBL, NOMLBL, TABLBL, ORDLBL, POXLBL, POYLBL, TAXLBL, TAYLBL, TXTLBL, CARLBL) VALUES
('TPV-TAC', 'L_NUMCAC', 1, 1, 10, 355, 100, 25, 'Ticket', 'S'),
('TPV-TAC', 'L_CODDAC', 1, 2, 240, 355, 150, 25, 'Código', 'S'),
('TPV-TAC', 'L_CANTIDAD', 1, 3, 400, 355, 100, 25, 'Cantidad', 'S'),
('TPV-TAC', 'L_TOTCAC', 1, 4, 520, 355, 150, 25, 'Total', 'S');
INSERT INTO LIS (FRMLIS, NOMLIS, FICLIS, ORDLIS, POXLIS, POYLIS, TAXLIS, TAYLIS, TABLIS, SELLIS, NSELIS, TSELIS, CONLIS, CORLIS, CARLIS, INSLIS) VALUES
('TPV-TAC', 'DAC', 'DAC', 1, 710, 10, 265, 330, 1,
  'DOCDAC|TIPDAC|CDCDAC|LINDAC|CODDAC|DESDAC|KOUDAC|CANDAC|PESDAC|PREDAC|TOTDAC', 'Doc.|Tipo|Número|Lín.|Art.|Descripción|K/U|Cant.|Peso|Precio|Importe',
  '0|0|0|0|0|90|0|35|40|0|55', 'DOCDAC|''@DOCCAC''|TIPDAC|''@TIPCAC''|CDCDAC|@NUMCAC', 'LINDAC', 'S', 'N'),
('TPV-TAC', 'FAM', 'FAM', 2, 10, 430, 220, 125, 1,
  'CODFAM|NOMFAM|ISNFAM|IMAFAM|0 AS NUMBOTONES|0 AS BOTARTINI|0 AS BOTARTFIN|0 AS IBOT', 'Fam.|Familia|Img.|Imagen|Botones|Primero|Último|Botón',
  '40|140|0|0|0|0|0|0', '', 'CODFAM', 'S', 'N'),
('TPV-TAC', 'ART', 'ART', 3, 240, 430, 460, 125, 1,
  'CODART|DESART|FAMART|PV1ART|PV2ART|PV3ART|PV4ART|PV5ART|PV6ART|KOUART|PESART|PE1ART|GLOART|TE1ART|AGRSNART|ISNART|IMAART|0 AS IBOT',
  'Código|Artículo|Fam.|Precio|P2|P3|P4|P5|P6|K/U|Peso|Peso 1|Lotes|Texto|Agrupa|Img.|Imagen|Botón', '70|200|40|70|0|0|0|0|0|40|0|0|0|0|0|0|0|0', '', 'FAMART,CODART', 'S', 'N'),
('TPV-TAC', 'USU', 'USU', 4, 710, 430, 265, 125, 1, 'CODUSU|NOMUSU|0 AS IBOT', 'Empleado|Nombre|Botón', '60|180|0', '', 'CODUSU', 'S', 'N');
INSERT INTO BOT (FRMBOT, NOMBOT, TABBOT, ORDBOT, POXBOT, POYBOT, TAXBOT, TAYBOT, TXTBOT, DEFBOT, CARBOT, VISBOT, ACCBOT) VALUES
('TPV-TAC', 'IMPYCOB', 1, 21, 850, 375, 125, 45, 'Cobrar', 'Cobrar el ticket y empezar otro', 'S', '', '(FUN-TAC-COBCAC=)'),
('TPV-TAC', 'DATOS', 1, 22, 10, 10, 10, 10, '', 'Tras los datos de un artículo', 'S', 'N', ''),
('TPV-TAC', 'VISOR', 1, 23, 10, 10, 10, 10, '', 'Visor del cliente', 'S', 'N', ''),
('TPV-TAC', 'SELEMP', 1, 24, 10, 10, 10, 10, '', 'Tras elegir el empleado', 'S', 'N', ''),
('TPV-TAC', 'HER-SAL', 0, 25, 850, 580, 125, 45, 'Salir', 'Salir del punto de venta', 'S', '', '');

-- TAC-TEC: the touch keypad, opened by a double click on a text when TECTAC is S (FUN-TECLADOTAC). TEXTO
-- shows the text being typed in; each key goes to the last text of the screen it was opened from
-- (FUN-MANT-TECLA, FR_Mant_Tecla).
INSERT INTO FRM (NOMFRM, TITFRM, TAXFRM, TAYFRM, TABFRM, TIPFRM, LISFRM) VALUES ('TAC-TEC', 'Teclado', 230, 390, 0, 'U', 'N');
INSERT INTO TXT (FRMTXT, NOMTXT, ORDTXT, TXTTXT, POXTXT, POYTXT, TAXTXT, TAYTXT, MAXTXT, TIPTXT, FORTXT, CARTXT) VALUES
('TAC-TEC', 'TEXTO', 1, 'Texto que se teclea', 10, 10, 200, 30, 50, 'A', '', 'S');
INSERT INTO BOT (FRMBOT, NOMBOT, ORDBOT, POXBOT, POYBOT, TAXBOT, TAYBOT, TXTBOT, DEFBOT, CARBOT, ACCBOT) VALUES
('TAC-TEC', 'T7', 1, 10, 50, 60, 55, '7', 'Tecla 7', 'S', '(FUN-MANT-TECLA=7)'),
('TAC-TEC', 'T8', 2, 80, 50, 60, 55, '8', 'Tecla 8', 'S', '(FUN-MANT-TECLA=8)'),
('TAC-TEC', 'T9', 3, 150, 50, 60, 55, '9', 'Tecla 9', 'S', '(FUN-MANT-TECLA=9)'),
('TAC-TEC', 'T4', 4, 10, 110, 60, 55, '4', 'Tecla 4', 'S', '(FUN-MANT-TECLA=4)'),
('TAC-TEC', 'T5', 5, 80, 110, 60, 55, '5', 'Tecla 5', 'S', '(FUN-MANT-TECLA=5)'),
('TAC-TEC', 'T6', 6, 150, 110, 60, 55, '6', 'Tecla 6', 'S', '(FUN-MANT-TECLA=6)'),
('TAC-TEC', 'T1', 7, 10, 170, 60, 55, '1', 'Tecla 1', 'S', '(FUN-MANT-TECLA=1)'),
('TAC-TEC', 'T2', 8, 80, 170, 60, 55, '2', 'Tecla 2', 'S', '(FUN-MANT-TECLA=2)'),
('TAC-TEC', 'T3', 9, 150, 170, 60, 55, '3', 'Tecla 3', 'S', '(FUN-MANT-TECLA=3)'),
('TAC-TEC', 'T0', 10, 10, 230, 60, 55, '0', 'Tecla 0', 'S', '(FUN-MANT-TECLA=0)'),
('TAC-TEC', 'TCOMA', 11, 80, 230, 60, 55, ',', 'Tecla ,', 'S', '(FUN-MANT-TECLA=,)'),
('TAC-TEC', 'TBORRA', 12, 150, 230, 60, 55, '<-', 'Tecla <-', 'S', '(FUN-MANT-TECLA=BACKSPACE)'),
('TAC-TEC', 'TENTER', 13, 10, 290, 130, 55, 'Intro', 'Tecla Intro', 'S', '(FUN-MANT-TECLA=ENTER)'),
('TAC-TEC', 'HER-SAL', 14, 150, 290, 60, 55, 'Cerrar', 'Cerrar el teclado', 'S', '');

-- U-USUPAS: the employee's password, asked after BLQAUT seconds without use (Pide_Empleado_Password):
-- the password finds its user (EN1TXT, EN2TXT) and Aceptar sends the user's code back (DATO).
INSERT INTO FRM (NOMFRM, TITFRM, TAXFRM, TAYFRM, TABFRM, TIPFRM, LISFRM, POSFRM) VALUES ('U-USUPAS', 'Clave del empleado', 400, 200, 0, 'U', 'N', '1');
INSERT INTO TXT (FRMTXT, NOMTXT, ORDTXT, TXTTXT, POXTXT, POYTXT, TAXTXT, TAYTXT, MAXTXT, TIPTXT, FORTXT, CARTXT, VISTXT, EN1TXT, EN2TXT, ACDTXT) VALUES
('U-USUPAS', 'PASUSU', 1, 'Clave del empleado', 150, 30, 200, 30, 20, 'A', 'P', 'S', '', '(PASUSU)', '(DATO=CODUSU)', '(BOT-HER-ENV)'),
('U-USUPAS', 'DATO', 2, 'Empleado', 10, 10, 10, 10, 10, 'A', '', 'S', 'N', '', '', '');
INSERT INTO LBL (FRMLBL, NOMLBL, ORDLBL, POXLBL, POYLBL, TAXLBL, TAYLBL, TXTLBL, CARLBL) VALUES
('U-USUPAS', 'L_PASUSU', 1, 20, 30, 120, 30, 'Clave', 'S');
INSERT INTO BOT (FRMBOT, NOMBOT, ORDBOT, POXBOT, POYBOT, TAXBOT, TAYBOT, TXTBOT, DEFBOT, CARBOT) VALUES
('U-USUPAS', 'HER-ENV', 1, 150, 90, 120, 45, 'Aceptar', 'Entrar con esta clave', 'S');

-- M-CFGTAR: scheduled tasks (Carga_Tareas reads the active ones for the user or XTODOS; the main screen
-- runs their ACCCFGTAR actions from FEICFGTAR to FEFCFGTAR, between HINCFGTAR and HFICFGTAR, every
-- CADCFGTAR).
INSERT INTO FRM (NOMFRM, TITFRM, FICFRM, FI1FRM, FI2FRM, TAXFRM, TAYFRM, TABFRM, TAAFRM, PTXFRM, PTYFRM, TTXFRM, TTYFRM,
  TIPFRM, T00FRM, T01FRM, LISFRM, TALFRM, PLXFRM, PLYFRM, TLXFRM, TLYFRM, SELFRM, NSEFRM, TSEFRM, CORFRM, POSFRM) VALUES
('M-CFGTAR', 'Tareas programadas', 'CFGTAR', 'tarea', 'tareas', 1000, 700, 2, 1, 5, 5, 985, 560,
  'M', 'Lista', 'Tarea', 'S', 1, 5, 5, 965, 520,
  'USUCFGTAR|NOMCFGTAR|DESCFGTAR|ACTCFGTAR|FULCFGTAR|CONCFGTAR', 'Usuario|Tarea|Descripción|Activa|Última vez|Veces', '100|200|350|60|110|70',
  'USUCFGTAR,NOMCFGTAR', '1');
INSERT INTO TXT (FRMTXT, NOMTXT, TABTXT, ORDTXT, TXTTXT, POXTXT, POYTXT, TAXTXT, TAYTXT, MAXTXT, TIPTXT, FORTXT, CARTXT, DEFTXT) VALUES
('M-CFGTAR', 'USUCFGTAR', 2, 1, 'Usuario (XTODOS: todos)', 200, 20, 120, 25, 10, 'A', 'M', 'S', 'XTODOS'),
('M-CFGTAR', 'NOMCFGTAR', 2, 2, 'Nombre de la tarea', 200, 55, 400, 25, 35, 'A', 'M', 'S', ''),
('M-CFGTAR', 'DESCFGTAR', 2, 3, 'Descripción', 200, 90, 600, 25, 65, 'A', '', 'S', ''),
('M-CFGTAR', 'ACTCFGTAR', 2, 4, 'Activa (S/N)', 200, 125, 40, 25, 1, 'A', 'M', 'S', 'S'),
('M-CFGTAR', 'FEICFGTAR', 2, 5, 'Desde el día', 200, 160, 120, 25, 10, 'F', '', 'S', ''),
('M-CFGTAR', 'FEFCFGTAR', 2, 6, 'Hasta el día', 500, 160, 120, 25, 10, 'F', '', 'S', ''),
('M-CFGTAR', 'HINCFGTAR', 2, 7, 'Desde la hora (hh,mm)', 200, 195, 80, 25, 5, 'N', '2', 'S', ''),
('M-CFGTAR', 'HFICFGTAR', 2, 8, 'Hasta la hora (hh,mm)', 500, 195, 80, 25, 5, 'N', '2', 'S', ''),
('M-CFGTAR', 'CADCFGTAR', 2, 9, 'Cada (minutos)', 200, 230, 80, 25, 6, 'N', '2', 'S', ''),
('M-CFGTAR', 'SEMCFGTAR', 2, 10, 'Día de la semana (1 lunes .. 7 domingo)', 500, 230, 40, 25, 1, 'A', '', 'S', ''),
('M-CFGTAR', 'DIACFGTAR', 2, 11, 'Día del mes', 800, 230, 50, 25, 2, 'N', '0', 'S', ''),
('M-CFGTAR', 'ACCCFGTAR', 2, 12, 'Acciones', 200, 265, 700, 150, 9999, 'M', '', 'S', ''),
('M-CFGTAR', 'FULCFGTAR', 2, 13, 'Última vez', 200, 430, 120, 25, 10, 'F', '', 'S', ''),
('M-CFGTAR', 'HULCFGTAR', 2, 14, 'Hora de la última vez', 500, 430, 80, 25, 5, 'N', '2', 'S', ''),
('M-CFGTAR', 'CONCFGTAR', 2, 15, 'Veces que se ha hecho', 800, 430, 80, 25, 8, 'N', '0', 'S', '');
INSERT INTO LBL (FRMLBL, NOMLBL, TABLBL, ORDLBL, POXLBL, POYLBL, TAXLBL, TAYLBL, TXTLBL, CARLBL) VALUES
('M-CFGTAR', 'L_USUCFGTAR', 2, 1, 20, 20, 170, 25, 'Usuario', 'S'),
('M-CFGTAR', 'L_NOMCFGTAR', 2, 2, 20, 55, 170, 25, 'Tarea', 'S'),
('M-CFGTAR', 'L_DESCFGTAR', 2, 3, 20, 90, 170, 25, 'Descripción', 'S'),
('M-CFGTAR', 'L_ACTCFGTAR', 2, 4, 20, 125, 170, 25, 'Activa', 'S'),
('M-CFGTAR', 'L_FEICFGTAR', 2, 5, 20, 160, 170, 25, 'Desde el día', 'S'),
('M-CFGTAR', 'L_FEFCFGTAR', 2, 6, 360, 160, 130, 25, 'Hasta el día', 'S'),
('M-CFGTAR', 'L_HINCFGTAR', 2, 7, 20, 195, 170, 25, 'Desde la hora', 'S'),
('M-CFGTAR', 'L_HFICFGTAR', 2, 8, 360, 195, 130, 25, 'Hasta la hora', 'S'),
('M-CFGTAR', 'L_CADCFGTAR', 2, 9, 20, 230, 170, 25, 'Cada (minutos)', 'S'),
('M-CFGTAR', 'L_SEMCFGTAR', 2, 10, 360, 230, 130, 25, 'Día de la semana', 'S'),
('M-CFGTAR', 'L_DIACFGTAR', 2, 11, 660, 230, 130, 25, 'Día del mes', 'S'),
('M-CFGTAR', 'L_ACCCFGTAR', 2, 12, 20, 265, 170, 25, 'Acciones', 'S'),
('M-CFGTAR', 'L_FULCFGTAR', 2, 13, 20, 430, 170, 25, 'Última vez', 'S'),
('M-CFGTAR', 'L_HULCFGTAR', 2, 14, 360, 430, 130, 25, 'A las', 'S'),
('M-CFGTAR', 'L_CONCFGTAR', 2, 15, 660, 430, 130, 25, 'Veces', 'S');
INSERT INTO BOT (FRMBOT, NOMBOT, TABBOT, ORDBOT, POXBOT, POYBOT, TAXBOT, TAYBOT, TXTBOT, DEFBOT, CARBOT, FNOBOT, FTABOT)
  SELECT 'M-CFGTAR', NOMBOT, 0, ORDBOT, POXBOT, 575, 55, 40, TXTBOT, DEFBOT, 'S', 'Arial', 8 FROM BARRA;

-- Weighing and labels. The screens' timers (FR_MANT_Load) read the scale (Get_Peso: PESAJEPAR with
-- an address, or PESAJECOM) while LEERPESO / LEEPESO is S: U-PESBAL shows the weight and stores it in
-- BAL.PESBAL of the scale PESAJEBAL; U-PED-PES weighs an order line (PESDPC, less the tare; with
-- AUTOMATICO S the K line chosen in DPCPEN, the weight kept in PESOULT and LOTEFIJO put in EANAUT);
-- U-IMPETI weighs into PESO and prints the article's label (ETX, template ETIQUETA.TXT)
-- (and draws its EAN-13 in image 1); U-ETI-CPC / U-ETI-DPC weigh into PESOBRU on their ETIQUETAS tab; M-ETI keeps the labels to print.
INSERT INTO FRM (NOMFRM, TITFRM, TAXFRM, TAYFRM, TABFRM, TIPFRM, LISFRM, POSFRM) VALUES
('U-PESBAL', 'Pesaje en balanza', 700, 400, 0, 'U', 'N', '1'),
('U-PED-PES', 'Pesaje de pedidos', 700, 400, 0, 'U', 'N', '1'),
('U-IMPETI', 'Impresión de etiquetas', 700, 400, 0, 'U', 'N', '1');
INSERT INTO FRM (NOMFRM, TITFRM, TAXFRM, TAYFRM, TABFRM, TAAFRM, PTXFRM, PTYFRM, TTXFRM, TTYFRM, TIPFRM, T00FRM, LISFRM, POSFRM) VALUES
('U-ETI-CPC', 'Etiquetas de pedidos', 700, 400, 1, 1, 5, 5, 685, 300, 'U', 'ETIQUETAS', 'N', '1'),
('U-ETI-DPC', 'Etiquetas de líneas de pedidos', 700, 400, 1, 1, 5, 5, 685, 300, 'U', 'ETIQUETAS', 'N', '1');
INSERT INTO TXT (FRMTXT, NOMTXT, TABTXT, ORDTXT, TXTTXT, POXTXT, POYTXT, TAXTXT, TAYTXT, MAXTXT, TIPTXT, FORTXT, CARTXT, DEFTXT, VISTXT) VALUES
('U-PESBAL', 'LEERPESO', 0, 1, 'Leer el peso (S/N)', 250, 40, 40, 25, 1, 'A', 'M', 'S', 'S', ''),
('U-PESBAL', 'PESBAL', 0, 2, 'Peso en la balanza', 250, 80, 150, 40, 12, 'N', '3', 'S', '', ''),
('U-PED-PES', 'AUTOMATICO', 0, 1, 'Pesaje automático (S/N)', 250, 40, 40, 25, 1, 'A', 'M', 'S', 'N', ''),
('U-PED-PES', 'KOUART', 0, 2, 'Kilos o unidades (K/U)', 250, 75, 40, 25, 1, 'A', 'M', 'S', 'K', ''),
('U-PED-PES', 'TARA', 0, 3, 'Tara', 250, 110, 120, 25, 12, 'N', '3', 'S', '', ''),
('U-PED-PES', 'PESDPC', 0, 4, 'Peso neto de la línea', 250, 145, 150, 40, 12, 'N', '3', 'S', '', ''),
('U-PED-PES', 'LOTEFIJO', 0, 5, 'Lote fijo', 250, 195, 150, 25, 20, 'A', 'M', 'S', '', ''),
('U-PED-PES', 'EANAUT', 0, 6, 'Etiqueta o lote pesado', 250, 230, 150, 25, 30, 'A', 'M', 'S', '', ''),
('U-PED-PES', 'PESOULT', 0, 7, 'Último peso', 250, 265, 150, 25, 12, 'N', '3', 'S', '', ''),
('U-IMPETI', 'LEEPESO', 0, 1, 'Leer el peso (S/N)', 250, 40, 40, 25, 1, 'A', 'M', 'S', 'S', ''),
('U-IMPETI', 'CODART', 0, 2, 'Artículo', 250, 75, 150, 25, 15, 'A', 'M', 'S', '', ''),
('U-IMPETI', 'PESO', 0, 3, 'Peso', 250, 110, 150, 40, 12, 'N', '3', 'S', '', ''),
('U-IMPETI', 'PESOOK', 0, 4, 'Hay peso (S/N)', 250, 160, 40, 25, 1, 'A', 'M', 'S', 'N', ''),
('U-ETI-CPC', 'LEERPESO', 1, 1, 'Leer el peso (S/N)', 250, 40, 40, 25, 1, 'A', 'M', 'S', 'S', ''),
('U-ETI-CPC', 'PESOBRU', 1, 2, 'Peso bruto', 250, 80, 150, 40, 12, 'N', '3', 'S', '', ''),
('U-ETI-DPC', 'LEERPESO', 1, 1, 'Leer el peso (S/N)', 250, 40, 40, 25, 1, 'A', 'M', 'S', 'S', ''),
('U-ETI-DPC', 'PESOBRU', 1, 2, 'Peso bruto', 250, 80, 150, 40, 12, 'N', '3', 'S', '', '');
INSERT INTO LBL (FRMLBL, NOMLBL, TABLBL, ORDLBL, POXLBL, POYLBL, TAXLBL, TAYLBL, TXTLBL, CARLBL)
  SELECT FRMTXT, CONCAT('L_', NOMTXT), TABTXT, ORDTXT, 20, POYTXT, 220, 25, TXTTXT, 'S' FROM TXT
  WHERE FRMTXT IN ('U-PESBAL', 'U-PED-PES', 'U-IMPETI', 'U-ETI-CPC', 'U-ETI-DPC') AND VISTXT <> 'N';
-- U-PED-PES weighs, in its automatic mode, the line chosen in DPCPEN (the orders' lines) when it is by weight.
INSERT INTO LIS (FRMLIS, NOMLIS, FICLIS, ORDLIS, POXLIS, POYLIS, TAXLIS, TAYLIS, TABLIS, SELLIS, NSELIS, TSELIS, CONLIS, CORLIS, CARLIS, INSLIS) VALUES
('U-PED-PES', 'DPCPEN', 'DPC', 1, 410, 40, 270, 250, 0, 'CDCDPC|LINDPC|CODDPC|DESDPC|KOUDPC|CANDPC|PESDPC', 'Pedido|Lín.|Art.|Descripción|K/U|Cant.|Peso',
  '45|0|45|80|25|0|45', 'DOCDPC|''PED''', 'CDCDPC,LINDPC', 'S', 'N');
INSERT INTO BOT (FRMBOT, NOMBOT, TABBOT, ORDBOT, POXBOT, POYBOT, TAXBOT, TAYBOT, TXTBOT, DEFBOT, CARBOT, ACCBOT) VALUES
('U-PESBAL', 'HER-SAL', 0, 1, 540, 300, 120, 45, 'Salir', 'Volver', 'S', ''),
('U-PED-PES', 'HER-SAL', 0, 1, 540, 300, 120, 45, 'Salir', 'Volver', 'S', ''),
('U-IMPETI', 'LEEPESO', 0, 1, 420, 110, 110, 40, 'Pesar', 'Lee el peso de la báscula', 'S', '(FUN-ASIGNACION=PESO|(FUN-LEE-PESO--=))'),
('U-IMPETI', 'IMPRIMIR', 0, 2, 380, 300, 140, 45, 'Imprimir', 'Imprime la etiqueta del artículo con su peso', 'S',
  '(FUN-CODE13PRIN=(FUN-SELECCIONA=SELECT EANART FROM ART WHERE CODART = ''@CODART'')|1|2|240|110)(FUN-GRAB-REGIS=ETX;CODETX|ARTETX|PESETX|USUETX;CODETX = 1;1|CODART|PESO|#USUARIO)(FUN-IMPRIMEEAN=ETIQUETA.TXT)'),
('U-IMPETI', 'HER-SAL', 0, 3, 540, 300, 120, 45, 'Salir', 'Volver', 'S', ''),
('U-ETI-CPC', 'IMPRIMIR', 0, 1, 380, 320, 140, 45, 'Imprimir', 'Imprime las etiquetas preparadas', 'S', '(FUN-IMPRIMEEAN=ETIQUETA.TXT)'),
('U-ETI-CPC', 'HER-SAL', 0, 2, 540, 320, 120, 45, 'Salir', 'Volver', 'S', ''),
('U-ETI-DPC', 'IMPRIMIR', 0, 1, 380, 320, 140, 45, 'Imprimir', 'Imprime las etiquetas preparadas', 'S', '(FUN-IMPRIMEEAN=ETIQUETA.TXT)'),
('U-ETI-DPC', 'HER-SAL', 0, 2, 540, 320, 120, 45, 'Salir', 'Volver', 'S', '');

-- M-ETI: the labels waiting to be printed (ETX), with the button that prints them.
INSERT INTO FRM (NOMFRM, TITFRM, FICFRM, FI1FRM, FI2FRM, TAXFRM, TAYFRM, TABFRM, TAAFRM, PTXFRM, PTYFRM, TTXFRM, TTYFRM,
  TIPFRM, T00FRM, T01FRM, LISFRM, TALFRM, PLXFRM, PLYFRM, TLXFRM, TLYFRM, SELFRM, NSEFRM, TSEFRM, CORFRM, POSFRM) VALUES
('M-ETI', 'Etiquetas', 'ETX', 'etiqueta', 'etiquetas', 1000, 700, 2, 1, 5, 5, 985, 560,
  'M', 'Lista', 'Etiqueta', 'S', 1, 5, 5, 965, 520,
  'CODETX|ARTETX|DESETX|CANETX|PESETX|USUETX', 'Número|Artículo|Descripción|Cantidad|Peso|Usuario', '80|120|350|90|90|100', 'CODETX', '1');
INSERT INTO TXT (FRMTXT, NOMTXT, TABTXT, ORDTXT, TXTTXT, POXTXT, POYTXT, TAXTXT, TAYTXT, MAXTXT, TIPTXT, FORTXT, CARTXT) VALUES
('M-ETI', 'CODETX', 2, 1, 'Número de etiqueta', 200, 30, 100, 25, 6, 'N', '0', 'S'),
('M-ETI', 'ARTETX', 2, 2, 'Artículo', 200, 65, 150, 25, 15, 'A', 'M', 'S'),
('M-ETI', 'DESETX', 2, 3, 'Descripción', 200, 100, 500, 25, 65, 'A', 'M', 'S'),
('M-ETI', 'CANETX', 2, 4, 'Cantidad', 200, 135, 120, 25, 12, 'N', '3', 'S'),
('M-ETI', 'LOTETX', 2, 5, 'Lote', 200, 170, 200, 25, 20, 'A', 'M', 'S'),
('M-ETI', 'PESETX', 2, 6, 'Peso', 200, 205, 120, 25, 12, 'N', '3', 'S'),
('M-ETI', 'USUETX', 2, 7, 'Usuario', 200, 240, 120, 25, 10, 'A', 'M', 'S');
INSERT INTO LBL (FRMLBL, NOMLBL, TABLBL, ORDLBL, POXLBL, POYLBL, TAXLBL, TAYLBL, TXTLBL, CARLBL)
  SELECT 'M-ETI', CONCAT('L_', NOMTXT), 2, ORDTXT, 20, POYTXT, 170, 25, TXTTXT, 'S' FROM TXT WHERE FRMTXT = 'M-ETI';
INSERT INTO BOT (FRMBOT, NOMBOT, TABBOT, ORDBOT, POXBOT, POYBOT, TAXBOT, TAYBOT, TXTBOT, DEFBOT, CARBOT, FNOBOT, FTABOT)
  SELECT 'M-ETI', NOMBOT, 0, ORDBOT, POXBOT, 575, 55, 40, TXTBOT, DEFBOT, 'S', 'Arial', 8 FROM BARRA;
INSERT INTO BOT (FRMBOT, NOMBOT, TABBOT, ORDBOT, POXBOT, POYBOT, TAXBOT, TAYBOT, TXTBOT, DEFBOT, CARBOT, ACCBOT) VALUES
('M-ETI', 'IMPRIMIR', 0, 18, 870, 620, 110, 40, 'Imprimir', 'Imprime las etiquetas del usuario', 'S', '(FUN-IMPRIMEEAN=ETIQUETA.TXT)');
INSERT INTO FIC (CODFIC, TXTFIC, CLVFIC) VALUES ('ETX', 'Etiquetas por imprimir', 'CODETX');

-- U-BALPC: the customer's side of the PC scale. Its timer turns the adverts of the grids GEN and CRU
-- (the view VI_BALPC of the company), each shown for its SEGUNDOS in the texts INFOGEN / INFOCRU and
-- the images 1 and 2.
INSERT INTO FRM (NOMFRM, TITFRM, TAXFRM, TAYFRM, TABFRM, TIPFRM, LISFRM, POSFRM) VALUES ('U-BALPC', 'Prinerex', 1000, 700, 0, 'U', 'N', '1');
INSERT INTO TXT (FRMTXT, NOMTXT, TABTXT, ORDTXT, TXTTXT, POXTXT, POYTXT, TAXTXT, TAYTXT, MAXTXT, TIPTXT, FORTXT, CARTXT, DEFTXT, VISTXT) VALUES
('U-BALPC', 'INFOGEN', 0, 1, 'Anuncio', 20, 420, 460, 150, 9999, 'M', '', 'S', '', ''),
('U-BALPC', 'INFOCRU', 0, 2, 'Anuncio', 520, 420, 460, 150, 9999, 'M', '', 'S', '', ''),
('U-BALPC', 'IGEN', 0, 3, 'Anuncio general', 10, 10, 10, 10, 6, 'N', '0', 'S', '0', 'N'),
('U-BALPC', 'ISEGGEN', 0, 4, 'Segundos', 10, 10, 10, 10, 6, 'N', '0', 'S', '0', 'N'),
('U-BALPC', 'ICRU', 0, 5, 'Anuncio cruzado', 10, 10, 10, 10, 6, 'N', '0', 'S', '0', 'N'),
('U-BALPC', 'ISEGCRU', 0, 6, 'Segundos', 10, 10, 10, 10, 6, 'N', '0', 'S', '0', 'N');
INSERT INTO LIS (FRMLIS, NOMLIS, FICLIS, ORDLIS, POXLIS, POYLIS, TAXLIS, TAYLIS, TABLIS, SELLIS, NSELIS, TSELIS, CONLIS, CORLIS, CARLIS, INSLIS) VALUES
('U-BALPC', 'GEN', 'VI_BALPC', 1, 10, 10, 10, 10, 0, 'CODART|DESART|DTECART|ISNART|IMAART|OFERTAS|SEGUNDOS', 'Artículo|Descripción|Texto|Imagen|Foto|Ofertas|Segundos', '0|0|0|0|0|0|0', '', 'CODART', 'S', 'N'),
('U-BALPC', 'CRU', 'VI_BALPC', 2, 10, 10, 10, 10, 0, 'CODART|DESART|DTECART|ISNART|IMAART|OFERTAS|SEGUNDOS', 'Artículo|Descripción|Texto|Imagen|Foto|Ofertas|Segundos', '0|0|0|0|0|0|0', '', 'CODART', 'S', 'N');
INSERT INTO GRA (FRMGRA, LINGRA, TABGRA, GRAGRA, CARGRA) VALUES
('U-BALPC', 1, 0, '03,1,20,20,460,380', 'S'),
('U-BALPC', 2, 0, '03,2,520,20,460,380', 'S'),
('U-IMPETI', 1, 0, '03,1,420,160,240,110', 'S');

-- The main screen's buttons to the weighing and label screens.
INSERT INTO BOT (FRMBOT, NOMBOT, ORDBOT, POXBOT, POYBOT, TAXBOT, TAYBOT, TXTBOT, DEFBOT, ENLBOT, CARBOT) VALUES
('PRINCIPAL', 'PESAJE', 20, 410, 299, 175, 50, 'Pesaje en balanza', 'Peso de la báscula', 'U-PESBAL', 'S'),
('PRINCIPAL', 'PESAJEPED', 21, 595, 299, 175, 50, 'Pesaje de pedidos', 'Peso de las líneas de pedidos', 'U-PED-PES', 'S'),
('PRINCIPAL', 'IMPETI', 22, 780, 299, 175, 50, 'Imprimir etiquetas', 'Etiqueta de un artículo pesado', 'U-IMPETI', 'S'),
('PRINCIPAL', 'ETIQUETAS', 23, 40, 355, 175, 50, 'Etiquetas', 'Etiquetas por imprimir', 'M-ETI', 'S');
-- Required key fields: Campos_Ok refuses to save a record whose field is below its minimum value
-- (MIVTXT; text fields compare as text, so an empty one is below '0').
UPDATE TXT SET MIVTXT = '0' WHERE (FRMTXT, NOMTXT) IN (('M-ART', 'CODART'), ('M-PAR', 'USUPAR'), ('M-PAR', 'CODPAR'), ('M-CAC', 'DOCCAC'), ('M-CAC', 'TIPCAC'), ('M-CFGTAR', 'USUCFGTAR'), ('M-CFGTAR', 'NOMCFGTAR'));
UPDATE TXT SET MIVTXT = '1' WHERE (FRMTXT, NOMTXT) IN (('M-CLI', 'CODCLI'), ('M-PRO', 'CODPRO'), ('M-CAC', 'NUMCAC'));
-- Keys of the tables of the clock-in, race and wholesaler jobs (issue 23).
INSERT IGNORE INTO FIC (CODFIC, TXTFIC, CLVFIC) VALUES
('CPP', 'Pedidos de proveedores', 'DOCCPP,TIPCPP,NUMCPP'),
('DPP', 'Líneas de pedidos de proveedores', 'DOCDPP,TIPDPP,CDPDPP,LINDPP'),
('M_CLA', 'Clasificación de las marchas', 'MARM_CLA,DORM_CLA'),
('M_COR', 'Corredores', 'CODM_COR');

-- U-ACERCADE: about the program. MODCONFIG holds the date of the screens' last update (FtpBraletro
-- writes it); the other texts take their value when the screen opens (DEFTXT).
INSERT INTO FRM (NOMFRM, TITFRM, TAXFRM, TAYFRM, TABFRM, TIPFRM, LISFRM, POSFRM) VALUES
('U-ACERCADE', 'Acerca de Prinerex', 700, 450, 0, 'U', 'N', '1');
INSERT INTO LBL (FRMLBL, NOMLBL, ORDLBL, POXLBL, POYLBL, TAXLBL, TAYLBL, TXTLBL, CARLBL, FTALBL, FTILBL) VALUES
('U-ACERCADE', 'PROGRAMA', 1, 30, 20, 640, 40, 'Prinerex', 'S', 18, '1'),
('U-ACERCADE', 'L_EMPRESA', 2, 30, 90, 200, 25, 'Empresa', 'S', 0, ''),
('U-ACERCADE', 'L_USUARIO', 3, 30, 125, 200, 25, 'Usuario', 'S', 0, ''),
('U-ACERCADE', 'L_VERSIONBD', 4, 30, 160, 200, 25, 'Versión de la base de datos', 'S', 0, ''),
('U-ACERCADE', 'L_FECHA', 5, 30, 195, 200, 25, 'Fecha', 'S', 0, ''),
('U-ACERCADE', 'L_MODCONFIG', 6, 30, 230, 200, 25, 'Configuración de pantallas', 'S', 0, '');
INSERT INTO TXT (FRMTXT, NOMTXT, ORDTXT, TXTTXT, POXTXT, POYTXT, TAXTXT, TAYTXT, MAXTXT, TIPTXT, FORTXT, CARTXT, DEFTXT, ACTTXT) VALUES
('U-ACERCADE', 'EMPRESA', 1, 'Empresa', 250, 90, 400, 25, 100, 'A', '', 'S', '(FUN-SELECCIONA=SELECT VALPAR FROM PAR WHERE CODPAR = ''EMP01'' AND USUPAR = ''XTODOS'')', 'N'),
('U-ACERCADE', 'USUARIO', 2, 'Usuario', 250, 125, 200, 25, 10, 'A', '', 'S', '!USUARIO', 'N'),
('U-ACERCADE', 'VERSIONBD', 3, 'Versión de la base de datos', 250, 160, 200, 25, 10, 'A', '', 'S', '(FUN-SELECCIONA=SELECT VER FROM VERSION)', 'N'),
('U-ACERCADE', 'FECHA', 4, 'Fecha', 250, 195, 200, 25, 10, 'A', '', 'S', '!HOY', 'N'),
('U-ACERCADE', 'MODCONFIG', 5, 'Fecha de la configuración de pantallas', 250, 230, 200, 25, 30, 'A', '', 'S', '', 'N');
INSERT INTO BOT (FRMBOT, NOMBOT, ORDBOT, POXBOT, POYBOT, TAXBOT, TAYBOT, TXTBOT, DEFBOT, CARBOT) VALUES
('U-ACERCADE', 'HER-SAL', 1, 540, 300, 120, 45, 'Salir', 'Volver', 'S');
-- The downloads: the program's update (simple, or complete with the listings), a previous version kept
-- in ZACT7.yymmdd, and the company's data sent to / received from the technical service.
INSERT INTO BOT (FRMBOT, NOMBOT, ORDBOT, POXBOT, POYBOT, TAXBOT, TAYBOT, TXTBOT, DEFBOT, CARBOT, ACCBOT) VALUES
('U-ACERCADE', 'ACTUALIZA', 2, 30, 265, 120, 45, 'Actualizar', 'Descarga la actualización del programa', 'S', '(FUN-RECIBE-BRA=N)'),
('U-ACERCADE', 'ACTCOMPLETA', 3, 160, 265, 120, 45, 'Actualización completa', 'Descarga la actualización con los listados', 'S', '(FUN-RECIBE-BRA=S)'),
('U-ACERCADE', 'VERSIONANT', 4, 290, 265, 120, 45, 'Versión anterior', 'Instala una versión anterior del programa', 'S', '(FUN-VERSIONANT=)'),
('U-ACERCADE', 'ENVIADATOS', 5, 30, 320, 120, 45, 'Enviar datos', 'Envía los datos de la empresa al servicio técnico', 'S', '(FUN-ENVIADATOS=*.*)'),
('U-ACERCADE', 'RECIBDATOS', 6, 160, 320, 120, 45, 'Recibir datos', 'Recibe los datos de la empresa del servicio técnico', 'S', '(FUN-RECIBDATOS=)');

-- U-PIST-CLU: clocking in and out (FR_MANT's timer puts the time and date each minute, read-only, and
-- shows the user's clock-ins of the day in FICHAJES; FICHAR records one). Opened at the start with
-- FICHAUT S. U-TAC-CLU: the touch screen, which clocks in on opening and closes after CONTADOR seconds.
INSERT INTO FRM (NOMFRM, TITFRM, TAXFRM, TAYFRM, TABFRM, TIPFRM, LISFRM, POSFRM) VALUES
('U-PIST-CLU', 'Fichaje', 700, 450, 0, 'U', 'N', '1'),
('U-TAC-CLU', 'Fichaje', 700, 450, 0, 'U', 'N', '1');
INSERT INTO LBL (FRMLBL, NOMLBL, ORDLBL, POXLBL, POYLBL, TAXLBL, TAYLBL, TXTLBL, CARLBL) VALUES
('U-PIST-CLU', 'L_FECHA', 1, 30, 40, 150, 25, 'Fecha', 'S'),
('U-PIST-CLU', 'L_HORA', 2, 30, 75, 150, 25, 'Hora', 'S'),
('U-PIST-CLU', 'L_FICHADO', 3, 30, 150, 150, 25, 'Fichado', 'S'),
('U-PIST-CLU', 'L_FICHAJES', 4, 30, 185, 150, 25, 'Fichajes de hoy', 'S'),
('U-TAC-CLU', 'L_FICHADO', 1, 30, 40, 150, 25, 'Fichado', 'S'),
('U-TAC-CLU', 'L_FICHAJES', 2, 30, 75, 150, 25, 'Fichajes de hoy', 'S'),
('U-TAC-CLU', 'L_CONTADOR', 3, 30, 110, 150, 25, 'Se cierra en', 'S');
INSERT INTO TXT (FRMTXT, NOMTXT, ORDTXT, TXTTXT, POXTXT, POYTXT, TAXTXT, TAYTXT, MAXTXT, TIPTXT, FORTXT, CARTXT, DEFTXT, ACTTXT) VALUES
('U-PIST-CLU', 'FECHA', 1, 'Fecha', 200, 40, 120, 25, 10, 'A', '', 'S', '!HOY', 'N'),
('U-PIST-CLU', 'HORA', 2, 'Hora', 200, 75, 80, 25, 5, 'A', '', 'S', '!HORAPUN', 'N'),
('U-PIST-CLU', 'FICHADO', 3, 'Fichaje hecho en esta pantalla', 200, 150, 200, 25, 20, 'A', '', 'S', '', 'N'),
('U-PIST-CLU', 'FICHAJES', 4, 'Fichajes de hoy del usuario', 200, 185, 450, 25, 200, 'A', '', 'S', '(FUN-FICHAR-VER=)', 'N'),
('U-TAC-CLU', 'FICHADO', 1, 'Fichaje hecho en esta pantalla', 200, 40, 200, 25, 20, 'A', '', 'S', '', 'N'),
('U-TAC-CLU', 'FICHAJES', 2, 'Fichajes de hoy del usuario', 200, 75, 450, 25, 200, 'A', '', 'S', '(FUN-FICHAR-VER=)', 'N'),
('U-TAC-CLU', 'CONTADOR', 3, 'Segundos hasta cerrar', 200, 110, 60, 25, 3, 'N', '0', 'S', '10', 'N');
INSERT INTO BOT (FRMBOT, NOMBOT, ORDBOT, POXBOT, POYBOT, TAXBOT, TAYBOT, TXTBOT, DEFBOT, CARBOT, ACCBOT) VALUES
('U-PIST-CLU', 'HORAMEN', 1, 300, 75, 40, 25, '-', 'Un minuto menos', 'S', ''),
('U-PIST-CLU', 'HORAMAS', 2, 345, 75, 40, 25, '+', 'Un minuto más', 'S', ''),
('U-PIST-CLU', 'FICHAR', 3, 200, 230, 200, 60, 'Fichar', 'Fichar la entrada o la salida', 'S', '(FUN-FICHAR-CLU=)(FUN-FICHAR-VER=)'),
('U-PIST-CLU', 'HER-SAL', 4, 540, 300, 120, 45, 'Salir', 'Volver', 'S', ''),
('U-TAC-CLU', 'HER-SAL', 1, 540, 300, 120, 45, 'Salir', 'Volver', 'S', '');

-- U-M_TAREAS: the race's tasks (FR_MANT's timer runs FUN-TARMARCHAS every 15 seconds, 5 with 0TIPO
-- V). U-M_CRONO: the race clock: time since the start (0INICIO), runners arrived (PUESTO) and still
-- to come (FALTAN) in MARCHA, the first of each category (grid M_CLA, NUMCAT categories); with
-- SELEC A it alternates the data and the grid.
INSERT INTO FRM (NOMFRM, TITFRM, TAXFRM, TAYFRM, TABFRM, TIPFRM, LISFRM, POSFRM) VALUES
('U-M_TAREAS', 'Tareas de la marcha', 700, 450, 0, 'U', 'N', '1'),
('U-M_CRONO', 'Cronómetro de la marcha', 1000, 700, 0, 'U', 'N', '1');
INSERT INTO LBL (FRMLBL, NOMLBL, ORDLBL, POXLBL, POYLBL, TAXLBL, TAYLBL, TXTLBL, CARLBL) VALUES
('U-M_TAREAS', 'TITULO', 1, 30, 40, 600, 25, 'Las llegadas toman su puesto mientras esta pantalla está abierta', 'S'),
('U-M_CRONO', 'PUBLI', 1, 30, 20, 900, 40, 'Prinerex', 'S'),
('U-M_CRONO', 'PUBLI1', 2, 30, 600, 900, 40, '', 'S'),
('U-M_CRONO', 'INICIO', 3, 30, 90, 200, 30, 'Salida', 'S'),
('U-M_CRONO', 'HORA', 4, 30, 130, 200, 30, 'Hora', 'S'),
('U-M_CRONO', 'PUESTO', 5, 30, 210, 200, 30, 'Han llegado', 'S'),
('U-M_CRONO', 'FALTAN', 6, 30, 250, 200, 30, 'Faltan', 'S');
INSERT INTO TXT (FRMTXT, NOMTXT, ORDTXT, TXTTXT, POXTXT, POYTXT, TAXTXT, TAYTXT, MAXTXT, TIPTXT, FORTXT, CARTXT, DEFTXT, ACTTXT, VISTXT) VALUES
('U-M_CRONO', 'MARCHA', 1, 'Marcha', 250, 60, 200, 25, 20, 'A', '', 'S', '(FUN-SELECCIONA=SELECT VALPAR FROM PAR WHERE CODPAR = ''0MARCHA'' AND USUPAR = ''XTODOS'')', 'N', ''),
('U-M_CRONO', 'INICIO', 2, 'Hora de salida', 250, 90, 200, 30, 10, 'A', '', 'S', '', 'N', ''),
('U-M_CRONO', 'HORA', 3, 'Hora', 250, 130, 200, 30, 10, 'A', '', 'S', '', 'N', ''),
('U-M_CRONO', 'TIEMPO', 4, 'Tiempo de carrera', 250, 170, 200, 30, 10, 'A', '', 'S', '', 'N', ''),
('U-M_CRONO', 'PUESTO', 5, 'Corredores llegados', 250, 210, 200, 30, 6, 'N', '0', 'S', '0', 'N', ''),
('U-M_CRONO', 'FALTAN', 6, 'Corredores por llegar', 250, 250, 200, 30, 6, 'N', '0', 'S', '0', 'N', ''),
('U-M_CRONO', 'NUMCAT', 7, 'Categorías', 10, 10, 10, 10, 3, 'N', '0', 'S', '5', 'N', 'N'),
('U-M_CRONO', 'SELEC', 8, 'A: alterna datos y clasificación', 10, 10, 10, 10, 1, 'A', '', 'S', 'A', 'N', 'N');
INSERT INTO LIS (FRMLIS, NOMLIS, FICLIS, ORDLIS, POXLIS, POYLIS, TAXLIS, TAYLIS, TABLIS, SELLIS, NSELIS, TSELIS, CONLIS, CORLIS, CARLIS, INSLIS) VALUES
('U-M_CRONO', 'M_CLA', 'M_CLA', 1, 500, 90, 450, 450, 0, 'POSM_CLA|DORM_CLA|CATM_CLA|MARM_CLA', 'Puesto|Dorsal|Categoría|Marcha', '60|60|200|0',
  'MARM_CLA|''@MARCHA''', 'POSM_CLA', 'S', 'N');
INSERT INTO BOT (FRMBOT, NOMBOT, ORDBOT, POXBOT, POYBOT, TAXBOT, TAYBOT, TXTBOT, DEFBOT, CARBOT) VALUES
('U-M_TAREAS', 'HER-SAL', 1, 540, 300, 120, 45, 'Salir', 'Volver', 'S'),
('U-M_CRONO', 'HER-SAL', 1, 840, 620, 120, 45, 'Salir', 'Volver', 'S');

-- U-PASSWORD: the password a button with PASBOT asks for (FUN-PIDE-DATOS=U-PASSWORD: HER-ENV sends DATO
-- back to the button's screen). U-CAL: the calendar of the date fields (their C_ buttons open it modally;
-- a day picked in it goes to FECHA, which HER-ENV or Enter sends back to the field).
INSERT INTO FRM (NOMFRM, TITFRM, TAXFRM, TAYFRM, TABFRM, TIPFRM, LISFRM, POSFRM) VALUES
('U-PASSWORD', 'Contraseña', 420, 220, 0, 'U', 'N', '1'),
('U-CAL', 'Calendario', 300, 330, 0, 'U', 'N', '');
INSERT INTO LBL (FRMLBL, NOMLBL, ORDLBL, POXLBL, POYLBL, TAXLBL, TAYLBL, TXTLBL, CARLBL) VALUES
('U-PASSWORD', 'L_DATO', 1, 30, 40, 120, 25, 'Contraseña', 'S'),
('U-CAL', 'L_FECHA', 1, 20, 215, 70, 25, 'Fecha', 'S');
INSERT INTO TXT (FRMTXT, NOMTXT, ORDTXT, TXTTXT, POXTXT, POYTXT, TAXTXT, TAYTXT, MAXTXT, TIPTXT, FORTXT, CARTXT) VALUES
('U-PASSWORD', 'DATO', 1, 'Contraseña del botón', 160, 40, 200, 25, 20, 'A', 'P', 'S'),
('U-CAL', 'FECHA', 1, 'Fecha elegida en el calendario', 100, 215, 120, 25, 10, 'A', '', 'S');
INSERT INTO BOT (FRMBOT, NOMBOT, ORDBOT, POXBOT, POYBOT, TAXBOT, TAYBOT, TXTBOT, DEFBOT, CARBOT) VALUES
('U-PASSWORD', 'HER-ENV', 1, 140, 110, 120, 45, 'Aceptar', 'Aceptar la contraseña (Intro)', 'S'),
('U-PASSWORD', 'HER-SAL', 2, 270, 110, 120, 45, 'Salir', 'Volver sin contraseña', 'S'),
('U-CAL', 'HER-ENV', 1, 20, 255, 120, 45, 'Aceptar', 'Poner la fecha en el campo (Intro)', 'S'),
('U-CAL', 'HER-SAL', 2, 150, 255, 120, 45, 'Salir', 'Volver sin fecha', 'S');

-- U-CFG-ACC: the technician's console (ALT+F1 with the day's key): the instructions typed in ACCIONES
-- go back to the screen (HER-ENV), which runs them; ISQL opens the SQL console (iSql).
INSERT INTO FRM (NOMFRM, TITFRM, TAXFRM, TAYFRM, TABFRM, TIPFRM, LISFRM, POSFRM) VALUES
('U-CFG-ACC', 'Consola del servicio técnico', 800, 420, 0, 'U', 'N', '1');
INSERT INTO LBL (FRMLBL, NOMLBL, ORDLBL, POXLBL, POYLBL, TAXLBL, TAYLBL, TXTLBL, CARLBL) VALUES
('U-CFG-ACC', 'L_ACCIONES', 1, 20, 20, 700, 25, 'Instrucciones (FUN-) que se ejecutan en la pantalla', 'S');
INSERT INTO TXT (FRMTXT, NOMTXT, ORDTXT, TXTTXT, POXTXT, POYTXT, TAXTXT, TAYTXT, MAXTXT, TIPTXT, FORTXT, CARTXT) VALUES
('U-CFG-ACC', 'ACCIONES', 1, 'Instrucciones', 20, 50, 750, 250, 9999, 'M', '', 'S');
INSERT INTO BOT (FRMBOT, NOMBOT, ORDBOT, POXBOT, POYBOT, TAXBOT, TAYBOT, TXTBOT, DEFBOT, CARBOT, ACCBOT) VALUES
('U-CFG-ACC', 'HER-ENV', 1, 20, 320, 150, 45, 'Ejecutar', 'Ejecutar las instrucciones (F12)', 'S', ''),
('U-CFG-ACC', 'ISQL', 2, 190, 320, 150, 45, 'Consola SQL', 'Consultas y cambios en la base de datos', 'S', '(FUN-ISQL------=)'),
('U-CFG-ACC', 'HER-SAL', 3, 630, 320, 140, 45, 'Salir', 'Volver', 'S', '');

-- U-CONFIG: the configuration menu (the CONFIG button of the first screen in design mode). COPIARPANT
-- (FUN-COPIARPANT) copies a screen; it asks for the administrator's password.
INSERT INTO FRM (NOMFRM, TITFRM, TAXFRM, TAYFRM, TABFRM, TIPFRM, LISFRM, POSFRM) VALUES
('U-CONFIG', 'Configuración de pantallas', 700, 400, 0, 'U', 'N', '1');
INSERT INTO BOT (FRMBOT, NOMBOT, ORDBOT, POXBOT, POYBOT, TAXBOT, TAYBOT, TXTBOT, DEFBOT, CARBOT, ENLBOT, ACCBOT, PASBOT) VALUES
('U-CONFIG', 'TAREAS', 1, 40, 40, 300, 60, 'Tareas programadas', 'Mantenimiento de las tareas', 'S', 'M-CFGTAR', '', ''),
('U-CONFIG', 'COPIARPANT', 2, 40, 120, 300, 60, 'Copiar una pantalla', 'Copia una pantalla en otra nueva', 'S', '', '(FUN-COPIARPANT=)', 'ADMIN'),
('U-CONFIG', 'HER-SAL', 3, 540, 300, 120, 45, 'Salir', 'Volver', 'S', '', '', '');

-- The dashboard lights of PRINCIPAL: SEMnn shows the query of CFGSEM that the parameter SEMnn names
-- (green, amber or red by its value), runs its actions when pressed; ACTUASEM reads them again.
INSERT INTO BOT (FRMBOT, NOMBOT, ORDBOT, POXBOT, POYBOT, TAXBOT, TAYBOT, TXTBOT, DEFBOT, CARBOT) VALUES
('PRINCIPAL', 'SEM01', 10, 40, 420, 175, 40, '', '', 'S'),
('PRINCIPAL', 'SEM02', 11, 225, 420, 175, 40, '', '', 'S'),
('PRINCIPAL', 'SEM03', 12, 410, 420, 175, 40, '', '', 'S'),
('PRINCIPAL', 'SEM04', 13, 595, 420, 175, 40, '', '', 'S'),
('PRINCIPAL', 'SEM05', 14, 780, 420, 175, 40, '', '', 'S'),
('PRINCIPAL', 'SEM06', 15, 40, 476, 175, 40, '', '', 'S'),
('PRINCIPAL', 'SEM07', 16, 225, 476, 175, 40, '', '', 'S'),
('PRINCIPAL', 'SEM08', 17, 410, 476, 175, 40, '', '', 'S'),
('PRINCIPAL', 'SEM09', 18, 595, 476, 175, 40, '', '', 'S'),
('PRINCIPAL', 'SEM10', 19, 780, 476, 175, 40, '', '', 'S'),
('PRINCIPAL', 'ACTUASEM', 20, 40, 600, 200, 50, 'Actualizar semáforos', 'Vuelve a calcular los semáforos', 'S');

-- Required key fields: Campos_Ok refuses to save a record whose field is below its minimum value
-- (MIVTXT; text fields compare as text, so an empty one is below '0').
UPDATE TXT SET MIVTXT = '0' WHERE (FRMTXT, NOMTXT) IN (('M-ART', 'CODART'), ('M-PAR', 'USUPAR'), ('M-PAR', 'CODPAR'), ('M-CAC', 'DOCCAC'), ('M-CAC', 'TIPCAC'), ('M-CFGTAR', 'USUCFGTAR'), ('M-CFGTAR', 'NOMCFGTAR'));
UPDATE TXT SET MIVTXT = '1' WHERE (FRMTXT, NOMTXT) IN (('M-CLI', 'CODCLI'), ('M-PRO', 'CODPRO'), ('M-CAC', 'NUMCAC'), ('M-CAC', 'CLICAC'));

-- M-CAC passes a delivery note on to an invoice (FUN-ENLACE-C-A: document, type and number of the note,
-- customer side E, dated today) and shows the note again, now invoiced.
INSERT INTO BOT (FRMBOT, NOMBOT, TABBOT, ORDBOT, POXBOT, POYBOT, TAXBOT, TAYBOT, TXTBOT, DEFBOT, CARBOT, ACCBOT) VALUES
('M-CAC', 'ENLACE', 2, 19, 250, 88, 180, 30, 'A factura', 'Pasar el documento al siguiente (todas sus líneas)', 'S',
  '(FUN-ENLACE-C-A=CAC|@DOCCAC|@TIPCAC|CFC|FAC|@TIPCAC|@NUMCAC|@NUMCAC||||||||||||||E||||N||!HOY|0|0|0|A|0||)(FUN-REFRES-DAT=)');

-- The other documents are M-CAC's screen on their own tables: customer quotes, orders and invoices
-- (M-CRC, M-CPC, M-CFC) and the supplier's (M-CRP, M-CPP, M-CAP, M-CFP: PRO for CLI, CDP for CDC,
-- side R). Each but the invoices has the button that passes it on to the next document.
CREATE TEMPORARY TABLE DOCUMENTOS (PANTALLA VARCHAR(10), CAB CHAR(3), DET CHAR(3), TER CHAR(3), ENL CHAR(3), EOR CHAR(1),
  DOC CHAR(3), TITULO VARCHAR(50), FI1 VARCHAR(20), FI2 VARCHAR(20), SIGCAB CHAR(3), SIGDOC CHAR(3), SIGTXT VARCHAR(20));
INSERT INTO DOCUMENTOS VALUES
('M-CRC', 'CRC', 'DRC', 'CLI', 'CDC', 'E', 'PRE', 'Presupuestos de clientes', 'presupuesto', 'presupuestos', 'CPC', 'PED', 'A pedido'),
('M-CPC', 'CPC', 'DPC', 'CLI', 'CDC', 'E', 'PED', 'Pedidos de clientes', 'pedido', 'pedidos', 'CAC', 'ALB', 'A albarán'),
('M-CFC', 'CFC', 'DFC', 'CLI', 'CDC', 'E', 'FAC', 'Facturas de clientes', 'factura', 'facturas', '', '', ''),
('M-CRP', 'CRP', 'DRP', 'PRO', 'CDP', 'R', 'PRE', 'Presupuestos de proveedores', 'presupuesto', 'presupuestos', 'CPP', 'PED', 'A pedido'),
('M-CPP', 'CPP', 'DPP', 'PRO', 'CDP', 'R', 'PED', 'Pedidos a proveedores', 'pedido', 'pedidos', 'CAP', 'ALB', 'A albarán'),
('M-CAP', 'CAP', 'DAP', 'PRO', 'CDP', 'R', 'ALB', 'Albaranes de proveedores', 'albarán', 'albaranes', 'CFP', 'FAC', 'A factura'),
('M-CFP', 'CFP', 'DFP', 'PRO', 'CDP', 'R', 'FAC', 'Facturas de proveedores', 'factura', 'facturas', '', '', '');
DELIMITER //
CREATE FUNCTION DOC_TEXTO(X TEXT, D_CAB CHAR(3), D_DET CHAR(3), D_TER CHAR(3), D_ENL CHAR(3), D_EOR CHAR(1)) RETURNS TEXT DETERMINISTIC
  RETURN REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(X,
    'CLICAC', CONCAT(D_TER, D_CAB)), 'CDCDAC', CONCAT(D_ENL, D_DET)), 'CODCLI', CONCAT('COD', D_TER)), 'M-CLI', CONCAT('M-', D_TER)),
    'CAC', D_CAB), 'DAC', D_DET), 'E|@', CONCAT(D_EOR, '|@')), '||E||', CONCAT('||', D_EOR, '||')),
    'Clientes', IF(D_TER = 'CLI', 'Clientes', 'Proveedores')), 'Cliente', IF(D_TER = 'CLI', 'Cliente', 'Proveedor'))//
DELIMITER ;
INSERT INTO FRM (NOMFRM, TITFRM, FICFRM, FI1FRM, FI2FRM, TAXFRM, TAYFRM, TABFRM, TAAFRM, PTXFRM, PTYFRM, TTXFRM, TTYFRM,
  TIPFRM, T00FRM, T01FRM, LISFRM, TALFRM, PLXFRM, PLYFRM, TLXFRM, TLYFRM, SELFRM, NSEFRM, TSEFRM, CORFRM, POSFRM, ADGFRM)
  SELECT D.PANTALLA, D.TITULO, D.CAB, D.FI1, D.FI2, TAXFRM, TAYFRM, TABFRM, TAAFRM, PTXFRM, PTYFRM, TTXFRM, TTYFRM,
    TIPFRM, T00FRM, CONCAT(UPPER(LEFT(D.FI1, 1)), SUBSTRING(D.FI1, 2)), LISFRM, TALFRM, PLXFRM, PLYFRM, TLXFRM, TLYFRM,
    DOC_TEXTO(SELFRM, D.CAB, D.DET, D.TER, D.ENL, D.EOR), DOC_TEXTO(NSEFRM, D.CAB, D.DET, D.TER, D.ENL, D.EOR), TSEFRM,
    DOC_TEXTO(CORFRM, D.CAB, D.DET, D.TER, D.ENL, D.EOR), POSFRM, DOC_TEXTO(ADGFRM, D.CAB, D.DET, D.TER, D.ENL, D.EOR)
  FROM FRM, DOCUMENTOS D WHERE NOMFRM = 'M-CAC';
INSERT INTO TXT (FRMTXT, NOMTXT, TABTXT, ORDTXT, TXTTXT, POXTXT, POYTXT, TAXTXT, TAYTXT, MAXTXT, TIPTXT, FORTXT, CARTXT, DEFTXT, LISTXT, VISTXT, MIVTXT)
  SELECT D.PANTALLA, DOC_TEXTO(NOMTXT, D.CAB, D.DET, D.TER, D.ENL, D.EOR), TABTXT, ORDTXT,
    IF(NOMTXT = 'DOCCAC', CONCAT('Documento (', D.DOC, ')'), DOC_TEXTO(TXTTXT, D.CAB, D.DET, D.TER, D.ENL, D.EOR)),
    POXTXT, POYTXT, TAXTXT, TAYTXT, MAXTXT, TIPTXT, FORTXT, CARTXT,
    IF(NOMTXT = 'DOCCAC', D.DOC, DOC_TEXTO(DEFTXT, D.CAB, D.DET, D.TER, D.ENL, D.EOR)), DOC_TEXTO(LISTXT, D.CAB, D.DET, D.TER, D.ENL, D.EOR), VISTXT, MIVTXT
  FROM TXT, DOCUMENTOS D WHERE FRMTXT = 'M-CAC';
INSERT INTO LBL (FRMLBL, NOMLBL, TABLBL, ORDLBL, POXLBL, POYLBL, TAXLBL, TAYLBL, TXTLBL, CARLBL)
  SELECT D.PANTALLA, DOC_TEXTO(NOMLBL, D.CAB, D.DET, D.TER, D.ENL, D.EOR), TABLBL, ORDLBL, POXLBL, POYLBL, TAXLBL, TAYLBL,
    DOC_TEXTO(TXTLBL, D.CAB, D.DET, D.TER, D.ENL, D.EOR), CARLBL
  FROM LBL, DOCUMENTOS D WHERE FRMLBL = 'M-CAC';
INSERT INTO LIS (FRMLIS, NOMLIS, FICLIS, ORDLIS, POXLIS, POYLIS, TAXLIS, TAYLIS, TABLIS, SELLIS, NSELIS, TSELIS, CONLIS, CORLIS, CARLIS, ULTLIS,
  AANLIS, AAGLIS, ACMLIS)
  SELECT D.PANTALLA, D.DET, D.DET, ORDLIS, POXLIS, POYLIS, TAXLIS, TAYLIS, TABLIS, DOC_TEXTO(SELLIS, D.CAB, D.DET, D.TER, D.ENL, D.EOR),
    NSELIS, TSELIS, DOC_TEXTO(CONLIS, D.CAB, D.DET, D.TER, D.ENL, D.EOR), DOC_TEXTO(CORLIS, D.CAB, D.DET, D.TER, D.ENL, D.EOR), CARLIS,
    DOC_TEXTO(ULTLIS, D.CAB, D.DET, D.TER, D.ENL, D.EOR), DOC_TEXTO(AANLIS, D.CAB, D.DET, D.TER, D.ENL, D.EOR),
    DOC_TEXTO(AAGLIS, D.CAB, D.DET, D.TER, D.ENL, D.EOR), DOC_TEXTO(ACMLIS, D.CAB, D.DET, D.TER, D.ENL, D.EOR)
  FROM LIS, DOCUMENTOS D WHERE FRMLIS = 'M-CAC';
INSERT INTO BOT (FRMBOT, NOMBOT, TABBOT, ORDBOT, POXBOT, POYBOT, TAXBOT, TAYBOT, TXTBOT, DEFBOT, CARBOT, FNOBOT, FTABOT, ENLBOT, CAMBOT, ACCBOT)
  SELECT D.PANTALLA, IF(NOMBOT = 'CLIENTE' AND D.TER = 'PRO', 'PROVEEDOR', NOMBOT), TABBOT, ORDBOT, POXBOT, POYBOT, TAXBOT, TAYBOT,
    IF(NOMBOT = 'ENLACE', D.SIGTXT, DOC_TEXTO(TXTBOT, D.CAB, D.DET, D.TER, D.ENL, D.EOR)), DOC_TEXTO(DEFBOT, D.CAB, D.DET, D.TER, D.ENL, D.EOR),
    CARBOT, FNOBOT, FTABOT, DOC_TEXTO(ENLBOT, D.CAB, D.DET, D.TER, D.ENL, D.EOR), DOC_TEXTO(CAMBOT, D.CAB, D.DET, D.TER, D.ENL, D.EOR),
    REPLACE(DOC_TEXTO(ACCBOT, D.CAB, D.DET, D.TER, D.ENL, D.EOR), 'CFC|FAC', CONCAT(D.SIGCAB, '|', D.SIGDOC))
  FROM BOT, DOCUMENTOS D WHERE FRMBOT = 'M-CAC' AND (NOMBOT <> 'ENLACE' OR D.SIGCAB <> '');
DROP FUNCTION DOC_TEXTO;

-- The main screen opens them.
INSERT INTO BOT (FRMBOT, NOMBOT, ORDBOT, POXBOT, POYBOT, TAXBOT, TAYBOT, TXTBOT, DEFBOT, ENLBOT, CARBOT)
  SELECT 'PRINCIPAL', CONCAT('DOC-', CAB), 30 + FIND_IN_SET(CAB, 'CRC,CPC,CFC,CRP,CPP,CAP,CFP'),
    ELT(FIND_IN_SET(CAB, 'CRC,CPC,CFC,CRP,CPP,CAP,CFP'), 410, 595, 780, 40, 225, 410, 595), IF(TER = 'CLI', 131, 187),
    175, 50, TITULO, TITULO, PANTALLA, 'S'
  FROM DOCUMENTOS;

-- The key columns of the documents' tables.
INSERT IGNORE INTO FIC (CODFIC, TXTFIC, CLVFIC) VALUES
('DRC', 'Líneas de presupuestos de clientes', 'DOCDRC,TIPDRC,CDCDRC,LINDRC'),
('CRP', 'Presupuestos de proveedores', 'DOCCRP,TIPCRP,NUMCRP'),
('DRP', 'Líneas de presupuestos de proveedores', 'DOCDRP,TIPDRP,CDPDRP,LINDRP'),
('CAP', 'Albaranes de proveedores', 'DOCCAP,TIPCAP,NUMCAP'),
('DAP', 'Líneas de albaranes de proveedores', 'DOCDAP,TIPDAP,CDPDAP,LINDAP'),
('CFP', 'Facturas de proveedores', 'DOCCFP,TIPCFP,NUMCFP'),
('DFP', 'Líneas de facturas de proveedores', 'DOCDFP,TIPDFP,CDPDFP,LINDFP'),
('CDCTC', 'Documentos de clientes de tallas y colores', 'DOCCDCTC,TIPCDCTC,SERCDCTC,NUMCDCTC'),
('DDCTC', 'Líneas de documentos de clientes de tallas y colores', 'DOCDDCTC,TIPDDCTC,SERDDCTC,NUMDDCTC,LINDDCTC'),
('CDPTC', 'Documentos de proveedores de tallas y colores', 'DOCCDPTC,TIPCDPTC,SERCDPTC,NUMCDPTC'),
('DDPTC', 'Líneas de documentos de proveedores de tallas y colores', 'DOCDDPTC,TIPDDPTC,SERDDPTC,NUMDDPTC,LINDDPTC');

-- The screens' own tables, for the copy of a screen (FUN-COPIARPANT, Copiar_Pantalla: Graba writes each
-- row by these keys); DIV and CSS are the two of its eight tables that no screen fills here.
CREATE TABLE `DIV` (
  FRMDIV VARCHAR(50) NOT NULL DEFAULT '',
  NOMDIV VARCHAR(50) NOT NULL DEFAULT '',
  PRIMARY KEY (FRMDIV, NOMDIV)
);
CREATE TABLE CSS (
  FRMCSS VARCHAR(50) NOT NULL DEFAULT '',
  NOMCSS VARCHAR(50) NOT NULL DEFAULT '',
  PRIMARY KEY (FRMCSS, NOMCSS)
);
INSERT IGNORE INTO FIC (CODFIC, TXTFIC, CLVFIC) VALUES
('FRM', 'Pantallas', 'NOMFRM'), ('LBL', 'Etiquetas de las pantallas', 'FRMLBL,NOMLBL'), ('LIS', 'Listas de las pantallas', 'FRMLIS,NOMLIS'),
('TXT', 'Campos de las pantallas', 'FRMTXT,NOMTXT'), ('BOT', 'Botones de las pantallas', 'FRMBOT,NOMBOT'), ('CUA', 'Cuadros de las pantallas', 'FRMCUA,NOMCUA'),
('GRA', 'Gráficos de las pantallas', 'FRMGRA,LINGRA'), ('DIV', 'Capas de las pantallas', 'FRMDIV,NOMDIV'), ('CSS', 'Estilos de las pantallas', 'FRMCSS,NOMCSS');

-- M-STO: stock counts, supplier delivery notes of series STOCK (FR_MANT reads SRECAP: STOCK puts
-- the counted quantities in CANDAP, any other series in CANACTDAP). Their lines (grid DAP) come from
-- the hand-held terminal (the button TERMINAL: FUN-RECOGE-STO) or are typed (a line without article, '-'
-- at least, is dropped); REGULARIZA puts the stock of each line's article, warehouse and lot at what
-- was counted (FUN-REGULA-STO).
INSERT INTO FRM (NOMFRM, TITFRM, FICFRM, FI1FRM, FI2FRM, TAXFRM, TAYFRM, TABFRM, TAAFRM, PTXFRM, PTYFRM, TTXFRM, TTYFRM,
  TIPFRM, T00FRM, T01FRM, LISFRM, TALFRM, PLXFRM, PLYFRM, TLXFRM, TLYFRM, SELFRM, NSEFRM, TSEFRM, CORFRM, POSFRM) VALUES
('M-STO', 'Recuentos de existencias', 'CAP', 'recuento', 'recuentos', 1000, 700, 2, 1, 5, 5, 985, 560,
  'M', 'Lista', 'Recuento', 'S', 1, 5, 5, 965, 520,
  'DOCCAP|TIPCAP|NUMCAP|FECCAP|SRECAP|ESTCAP', 'Doc.|Tipo|Número|Fecha|Serie|Estado', '60|50|90|110|120|60', 'DOCCAP,TIPCAP,NUMCAP', '1');
INSERT INTO TXT (FRMTXT, NOMTXT, TABTXT, ORDTXT, TXTTXT, POXTXT, POYTXT, TAXTXT, TAYTXT, MAXTXT, TIPTXT, FORTXT, CARTXT, DEFTXT, LISTXT, VISTXT, MIVTXT) VALUES
('M-STO', 'DOCCAP', 2, 1, 'Documento', 120, 20, 60, 25, 3, 'A', 'M', 'S', 'ALB', '', '', '0'),
('M-STO', 'TIPCAP', 2, 2, 'Tipo', 250, 20, 40, 25, 1, 'A', 'M', 'S', '0', '', '', '0'),
('M-STO', 'NUMCAP', 2, 3, 'Número', 380, 20, 100, 25, 7, 'N', '0', 'S', '', '', '', '1'),
('M-STO', 'FECCAP', 2, 4, 'Fecha', 580, 20, 120, 25, 10, 'F', '', 'S', '!HOY', '', '', ''),
('M-STO', 'SRECAP', 2, 5, 'Serie (STOCK: recuento)', 120, 55, 150, 25, 30, 'A', 'M', 'S', 'STOCK', '', '', ''),
('M-STO', 'ESTCAP', 2, 6, 'Estado', 380, 55, 40, 25, 1, 'A', 'M', 'S', 'P', '', '', ''),
('M-STO', 'DOCDAP', 2, 7, 'Documento de la línea', 10, 10, 10, 10, 3, 'A', 'M', 'S', '@DOCCAP', 'DAP', 'N', ''),
('M-STO', 'TIPDAP', 2, 8, 'Tipo de la línea', 10, 10, 10, 10, 1, 'A', 'M', 'S', '@TIPCAP', 'DAP', 'N', ''),
('M-STO', 'CDPDAP', 2, 9, 'Número de la línea', 10, 10, 10, 10, 7, 'N', '0', 'S', '@NUMCAP', 'DAP', 'N', ''),
('M-STO', 'ALMDAP', 2, 10, 'Almacén de la línea', 10, 10, 10, 10, 4, 'N', '0', 'S', '1', 'DAP', 'N', ''),
('M-STO', 'LINDAP', 2, 11, 'Línea', 20, 495, 50, 25, 4, 'N', '0', 'S', '(FUN-CALCOPERAC=(FUN-CALCMAXLIN=DAP|LINDAP)|+|1)', 'DAP', '', ''),
('M-STO', 'CODDAP', 2, 12, 'Artículo', 80, 495, 120, 25, 15, 'A', 'M', 'S', '', 'DAP', '', '-'),
('M-STO', 'DESDAP', 2, 13, 'Descripción', 210, 495, 350, 25, 50, 'A', 'M', 'S', '', 'DAP', '', ''),
('M-STO', 'CANDAP', 2, 14, 'Contado', 570, 495, 90, 25, 10, 'N', '3', 'S', '', 'DAP', '', ''),
('M-STO', 'CA1DAP', 2, 15, 'Anterior', 670, 495, 90, 25, 10, 'N', '3', 'S', '', 'DAP', '', ''),
('M-STO', 'CANACTDAP', 2, 16, 'Actual', 770, 495, 90, 25, 10, 'N', '3', 'S', '', 'DAP', '', '');
INSERT INTO LBL (FRMLBL, NOMLBL, TABLBL, ORDLBL, POXLBL, POYLBL, TAXLBL, TAYLBL, TXTLBL, CARLBL) VALUES
('M-STO', 'L_DOCCAP', 2, 1, 20, 20, 95, 25, 'Documento', 'S'),
('M-STO', 'L_TIPCAP', 2, 2, 190, 20, 55, 25, 'Tipo', 'S'),
('M-STO', 'L_NUMCAP', 2, 3, 300, 20, 75, 25, 'Número', 'S'),
('M-STO', 'L_FECCAP', 2, 4, 500, 20, 75, 25, 'Fecha', 'S'),
('M-STO', 'L_SRECAP', 2, 5, 20, 55, 95, 25, 'Serie', 'S'),
('M-STO', 'L_ESTCAP', 2, 6, 300, 55, 75, 25, 'Estado', 'S');
INSERT INTO LIS (FRMLIS, NOMLIS, FICLIS, ORDLIS, POXLIS, POYLIS, TAXLIS, TAYLIS, TABLIS, SELLIS, NSELIS, TSELIS, CONLIS, CORLIS, CARLIS, ULTLIS) VALUES
('M-STO', 'DAP', 'DAP', 1, 10, 125, 950, 360, 2,
  'DOCDAP|TIPDAP|CDPDAP|ALMDAP|LINDAP|CODDAP|DESDAP|CANDAP|CA1DAP|CANACTDAP', 'Doc.|Tipo|Número|Alm.|Línea|Artículo|Descripción|Contado|Anterior|Actual',
  '0|0|0|0|50|120|350|90|90|90', 'DOCDAP|''@DOCCAP''|TIPDAP|''@TIPCAP''|CDPDAP|@NUMCAP', 'LINDAP', 'S', 'CANACTDAP');
INSERT INTO BOT (FRMBOT, NOMBOT, TABBOT, ORDBOT, POXBOT, POYBOT, TAXBOT, TAYBOT, TXTBOT, DEFBOT, CARBOT, FNOBOT, FTABOT)
  SELECT 'M-STO', NOMBOT, 0, ORDBOT, POXBOT, 575, 55, 40, TXTBOT, DEFBOT, 'S', 'Arial', 8 FROM BARRA;
INSERT INTO BOT (FRMBOT, NOMBOT, TABBOT, ORDBOT, POXBOT, POYBOT, TAXBOT, TAYBOT, TXTBOT, DEFBOT, CARBOT, ACCBOT) VALUES
('M-STO', 'TERMINAL', 2, 20, 800, 50, 150, 40, 'Terminal', 'Recoge las líneas del terminal portátil', 'S', '(FUN-RECOGE-STO=)'),
('M-STO', 'REGULARIZA', 2, 21, 620, 50, 150, 40, 'Regularizar', 'Deja las existencias en lo contado (el recuento grabado)', 'S', '(FUN-REGULA-STO=)');
INSERT INTO BOT (FRMBOT, NOMBOT, ORDBOT, POXBOT, POYBOT, TAXBOT, TAYBOT, TXTBOT, DEFBOT, ENLBOT, CARBOT) VALUES
('PRINCIPAL', 'RECUENTOS', 10, 40, 299, 175, 50, 'Recuentos de existencias', 'Recuentos del almacén, del terminal portátil', 'M-STO', 'S');

-- The hand-held terminal on the documents (button TERMINAL): the customer delivery notes take its lines
-- (FUN-RECOGE-DET) and the supplier delivery notes its goods in (FUN-RECOGE-ENT), each line priced as
-- Recoge_Det prices it: with the line's discounts and the customer's or supplier's tariff, tariff
-- customer and delivery postcode, held on the screen but not shown; the customer orders pass what it
-- read to a delivery note (FUN-RECOGE-ENL; VA2CPC holds that note's number while the lines go on it).
INSERT INTO TXT (FRMTXT, NOMTXT, TABTXT, ORDTXT, TXTTXT, POXTXT, POYTXT, TAXTXT, TAYTXT, MAXTXT, TIPTXT, FORTXT, CARTXT, DEFTXT, LISTXT, VISTXT) VALUES
('M-CAC', 'CPEDIE', 2, 20, 'Código postal de la dirección de entrega', 10, 10, 10, 10, 8, 'A', 'M', 'S', '', '', 'N'),
('M-CAC', 'TARCLI', 2, 21, 'Tarifa del cliente', 10, 10, 10, 10, 1, 'A', 'M', 'S', '', '', 'N'),
('M-CAC', 'TTACLI', 2, 22, 'Cliente de tarifa', 10, 10, 10, 10, 6, 'N', '0', 'S', '', '', 'N'),
('M-CAC', 'DT1DAC', 2, 23, 'Descuento 1', 10, 10, 10, 10, 6, 'N', '2', 'S', '', 'DAC', 'N'),
('M-CAC', 'DT2DAC', 2, 24, 'Descuento 2', 10, 10, 10, 10, 6, 'N', '2', 'S', '', 'DAC', 'N'),
('M-CAC', 'DT3DAC', 2, 25, 'Descuento 3', 10, 10, 10, 10, 6, 'N', '2', 'S', '', 'DAC', 'N'),
('M-CAP', 'CPEDIP', 2, 20, 'Código postal de la dirección', 10, 10, 10, 10, 8, 'A', 'M', 'S', '', '', 'N'),
('M-CAP', 'TARPRO', 2, 21, 'Tarifa del proveedor', 10, 10, 10, 10, 1, 'A', 'M', 'S', '', '', 'N'),
('M-CAP', 'TTAPRO', 2, 22, 'Proveedor de tarifa', 10, 10, 10, 10, 6, 'N', '0', 'S', '', '', 'N'),
('M-CAP', 'DT1DAP', 2, 23, 'Descuento 1', 10, 10, 10, 10, 6, 'N', '2', 'S', '', 'DAP', 'N'),
('M-CAP', 'DT2DAP', 2, 24, 'Descuento 2', 10, 10, 10, 10, 6, 'N', '2', 'S', '', 'DAP', 'N'),
('M-CAP', 'DT3DAP', 2, 25, 'Descuento 3', 10, 10, 10, 10, 6, 'N', '2', 'S', '', 'DAP', 'N'),
('M-CPC', 'VA2CPC', 2, 20, 'Albarán al que pasan las líneas', 10, 10, 10, 10, 7, 'N', '0', 'S', '', '', 'N');
INSERT INTO BOT (FRMBOT, NOMBOT, TABBOT, ORDBOT, POXBOT, POYBOT, TAXBOT, TAYBOT, TXTBOT, DEFBOT, CARBOT, ACCBOT) VALUES
('M-CAC', 'TERMINAL', 2, 20, 760, 15, 140, 30, 'Terminal', 'Recoge las líneas del terminal portátil', 'S', '(FUN-RECOGE-DET=DAC)'),
('M-CAP', 'TERMINAL', 2, 20, 760, 15, 140, 30, 'Terminal', 'Recoge las entradas del terminal portátil', 'S', '(FUN-RECOGE-ENT=DAP)'),
('M-CPC', 'TERMINAL', 2, 20, 760, 15, 140, 30, 'Terminal', 'Pasa a un albarán lo servido según el terminal portátil', 'S', '(FUN-RECOGE-ENL=DPC)');
-- A line without article is no line (a new one left empty is dropped when the document is saved).
UPDATE TXT SET MIVTXT = '-' WHERE (FRMTXT, NOMTXT) IN (('M-CAC', 'CODDAC'), ('M-CAP', 'CODDAP'), ('M-CPC', 'CODDPC'));

-- M-CMO: moves between warehouses (CMO), their lines (grid DMO) from the warehouse of origin to the
-- destination one; the button TERMINAL reads them from the hand-held terminal (FUN-RECOGE-MOV).
-- M-CEN: deliveries (CEN), their lines (grid DEN) from the terminal too (FUN-RECOGE-EGA).
INSERT INTO FRM (NOMFRM, TITFRM, FICFRM, FI1FRM, FI2FRM, TAXFRM, TAYFRM, TABFRM, TAAFRM, PTXFRM, PTYFRM, TTXFRM, TTYFRM,
  TIPFRM, T00FRM, T01FRM, LISFRM, TALFRM, PLXFRM, PLYFRM, TLXFRM, TLYFRM, SELFRM, NSEFRM, TSEFRM, CORFRM, POSFRM) VALUES
('M-CMO', 'Movimientos entre almacenes', 'CMO', 'movimiento', 'movimientos', 1000, 700, 2, 1, 5, 5, 985, 560,
  'M', 'Lista', 'Movimiento', 'S', 1, 5, 5, 965, 520,
  'DOCCMO|TIPCMO|NUMCMO|FECCMO|AORCMO|ADECMO', 'Doc.|Tipo|Número|Fecha|Origen|Destino', '60|50|90|110|70|70', 'DOCCMO,TIPCMO,NUMCMO', '1'),
('M-CEN', 'Entregas', 'CEN', 'entrega', 'entregas', 1000, 700, 2, 1, 5, 5, 985, 560,
  'M', 'Lista', 'Entrega', 'S', 1, 5, 5, 965, 520,
  'NUMCEN|FECCEN|CLICEN', 'Número|Fecha|Cliente', '90|110|80', 'NUMCEN', '1');
INSERT INTO TXT (FRMTXT, NOMTXT, TABTXT, ORDTXT, TXTTXT, POXTXT, POYTXT, TAXTXT, TAYTXT, MAXTXT, TIPTXT, FORTXT, CARTXT, DEFTXT, LISTXT, VISTXT, MIVTXT) VALUES
('M-CMO', 'DOCCMO', 2, 1, 'Documento', 120, 20, 60, 25, 3, 'A', 'M', 'S', 'MOV', '', '', '0'),
('M-CMO', 'TIPCMO', 2, 2, 'Tipo', 250, 20, 40, 25, 1, 'A', 'M', 'S', '0', '', '', '0'),
('M-CMO', 'NUMCMO', 2, 3, 'Número', 380, 20, 100, 25, 7, 'N', '0', 'S', '', '', '', '1'),
('M-CMO', 'FECCMO', 2, 4, 'Fecha', 580, 20, 120, 25, 10, 'F', '', 'S', '!HOY', '', '', ''),
('M-CMO', 'AORCMO', 2, 5, 'Almacén de origen', 120, 55, 60, 25, 4, 'N', '0', 'S', '1', '', '', ''),
('M-CMO', 'ADECMO', 2, 6, 'Almacén de destino', 380, 55, 60, 25, 4, 'N', '0', 'S', '', '', '', ''),
('M-CMO', 'DOCDMO', 2, 7, 'Documento de la línea', 10, 10, 10, 10, 3, 'A', 'M', 'S', '@DOCCMO', 'DMO', 'N', ''),
('M-CMO', 'TIPDMO', 2, 8, 'Tipo de la línea', 10, 10, 10, 10, 1, 'A', 'M', 'S', '@TIPCMO', 'DMO', 'N', ''),
('M-CMO', 'NUMDMO', 2, 9, 'Número de la línea', 10, 10, 10, 10, 7, 'N', '0', 'S', '@NUMCMO', 'DMO', 'N', ''),
('M-CMO', 'LINDMO', 2, 10, 'Línea', 20, 495, 50, 25, 4, 'N', '0', 'S', '(FUN-CALCOPERAC=(FUN-CALCMAXLIN=DMO|LINDMO)|+|1)', 'DMO', '', ''),
('M-CMO', 'CODDMO', 2, 11, 'Artículo', 80, 495, 120, 25, 15, 'A', 'M', 'S', '', 'DMO', '', '-'),
('M-CMO', 'AORDMO', 2, 12, 'Origen', 210, 495, 70, 25, 4, 'N', '0', 'S', '@AORCMO', 'DMO', '', ''),
('M-CMO', 'ADEDMO', 2, 13, 'Destino', 290, 495, 70, 25, 4, 'N', '0', 'S', '@ADECMO', 'DMO', '', ''),
('M-CMO', 'CANDMO', 2, 14, 'Cantidad', 370, 495, 90, 25, 10, 'N', '3', 'S', '', 'DMO', '', ''),
('M-CEN', 'NUMCEN', 2, 1, 'Número', 120, 20, 100, 25, 7, 'N', '0', 'S', '', '', '', '1'),
('M-CEN', 'FECCEN', 2, 2, 'Fecha', 380, 20, 120, 25, 10, 'F', '', 'S', '!HOY', '', '', ''),
('M-CEN', 'CLICEN', 2, 3, 'Cliente', 580, 20, 80, 25, 6, 'N', '0', 'S', '', '', '', ''),
('M-CEN', 'NUMDEN', 2, 4, 'Número de la línea', 10, 10, 10, 10, 7, 'N', '0', 'S', '@NUMCEN', 'DEN', 'N', ''),
('M-CEN', 'LINDEN', 2, 5, 'Línea', 20, 495, 50, 25, 4, 'N', '0', 'S', '(FUN-CALCOPERAC=(FUN-CALCMAXLIN=DEN|LINDEN)|+|1)', 'DEN', '', ''),
('M-CEN', 'ARTDEN', 2, 6, 'Artículo', 80, 495, 120, 25, 15, 'A', 'M', 'S', '', 'DEN', '', '-'),
('M-CEN', 'DESDEN', 2, 7, 'Descripción', 210, 495, 350, 25, 50, 'A', 'M', 'S', '', 'DEN', '', ''),
('M-CEN', 'CANDEN', 2, 8, 'Cantidad', 570, 495, 90, 25, 10, 'N', '3', 'S', '', 'DEN', '', '');
INSERT INTO LBL (FRMLBL, NOMLBL, TABLBL, ORDLBL, POXLBL, POYLBL, TAXLBL, TAYLBL, TXTLBL, CARLBL) VALUES
('M-CMO', 'L_DOCCMO', 2, 1, 20, 20, 95, 25, 'Documento', 'S'),
('M-CMO', 'L_TIPCMO', 2, 2, 190, 20, 55, 25, 'Tipo', 'S'),
('M-CMO', 'L_NUMCMO', 2, 3, 300, 20, 75, 25, 'Número', 'S'),
('M-CMO', 'L_FECCMO', 2, 4, 500, 20, 75, 25, 'Fecha', 'S'),
('M-CMO', 'L_AORCMO', 2, 5, 20, 55, 95, 25, 'Origen', 'S'),
('M-CMO', 'L_ADECMO', 2, 6, 300, 55, 75, 25, 'Destino', 'S'),
('M-CEN', 'L_NUMCEN', 2, 1, 20, 20, 95, 25, 'Número', 'S'),
('M-CEN', 'L_FECCEN', 2, 2, 300, 20, 75, 25, 'Fecha', 'S'),
('M-CEN', 'L_CLICEN', 2, 3, 500, 20, 75, 25, 'Cliente', 'S');
INSERT INTO LIS (FRMLIS, NOMLIS, FICLIS, ORDLIS, POXLIS, POYLIS, TAXLIS, TAYLIS, TABLIS, SELLIS, NSELIS, TSELIS, CONLIS, CORLIS, CARLIS, ULTLIS) VALUES
('M-CMO', 'DMO', 'DMO', 1, 10, 125, 950, 360, 2,
  'DOCDMO|TIPDMO|NUMDMO|LINDMO|CODDMO|AORDMO|ADEDMO|CANDMO', 'Doc.|Tipo|Número|Línea|Artículo|Origen|Destino|Cantidad',
  '0|0|0|50|120|70|70|90', 'DOCDMO|''@DOCCMO''|TIPDMO|''@TIPCMO''|NUMDMO|@NUMCMO', 'LINDMO', 'S', 'CANDMO'),
('M-CEN', 'DEN', 'DEN', 1, 10, 125, 950, 360, 2,
  'NUMDEN|LINDEN|ARTDEN|DESDEN|CANDEN', 'Número|Línea|Artículo|Descripción|Cantidad', '0|50|120|350|90', 'NUMDEN|@NUMCEN', 'LINDEN', 'S', 'CANDEN');
INSERT INTO BOT (FRMBOT, NOMBOT, TABBOT, ORDBOT, POXBOT, POYBOT, TAXBOT, TAYBOT, TXTBOT, DEFBOT, CARBOT, FNOBOT, FTABOT)
  SELECT P.NOMFRM, NOMBOT, 0, ORDBOT, POXBOT, 575, 55, 40, TXTBOT, DEFBOT, 'S', 'Arial', 8 FROM BARRA, FRM P WHERE P.NOMFRM IN ('M-CMO', 'M-CEN');
INSERT INTO BOT (FRMBOT, NOMBOT, TABBOT, ORDBOT, POXBOT, POYBOT, TAXBOT, TAYBOT, TXTBOT, DEFBOT, CARBOT, ACCBOT) VALUES
('M-CMO', 'TERMINAL', 2, 20, 800, 50, 150, 40, 'Terminal', 'Recoge las líneas del terminal portátil', 'S', '(FUN-RECOGE-MOV=)'),
('M-CEN', 'TERMINAL', 2, 20, 800, 50, 150, 40, 'Terminal', 'Recoge las líneas del terminal portátil', 'S', '(FUN-RECOGE-EGA=)');
INSERT INTO BOT (FRMBOT, NOMBOT, ORDBOT, POXBOT, POYBOT, TAXBOT, TAYBOT, TXTBOT, DEFBOT, ENLBOT, CARBOT) VALUES
('PRINCIPAL', 'MOVIMIENTOS', 11, 225, 299, 175, 50, 'Movimientos entre almacenes', 'Traspasos de un almacén a otro', 'M-CMO', 'S'),
('PRINCIPAL', 'ENTREGAS', 12, 40, 243, 175, 50, 'Entregas', 'Entregas a clientes', 'M-CEN', 'S');
INSERT IGNORE INTO FIC (CODFIC, TXTFIC, CLVFIC) VALUES
('CMO', 'Movimientos entre almacenes', 'DOCCMO,TIPCMO,NUMCMO'),
('DMO', 'Líneas de movimientos entre almacenes', 'DOCDMO,TIPDMO,NUMDMO,LINDMO'),
('CEN', 'Entregas', 'NUMCEN');

-- M-POB: the users' messages (POB; ESTPOB P while pending). FUN-MUESTRAMEN opens it on the list of the
-- user's pending ones, of one day if given (Muestra_Mensajes).
INSERT INTO FRM (NOMFRM, TITFRM, FICFRM, FI1FRM, FI2FRM, TAXFRM, TAYFRM, TABFRM, TAAFRM, PTXFRM, PTYFRM, TTXFRM, TTYFRM,
  TIPFRM, T00FRM, T01FRM, LISFRM, TALFRM, PLXFRM, PLYFRM, TLXFRM, TLYFRM, SELFRM, NSEFRM, TSEFRM, CORFRM, POSFRM) VALUES
('M-POB', 'Mensajes', 'POB', 'mensaje', 'mensajes', 1000, 700, 2, 1, 5, 5, 985, 560,
  'M', 'Lista', 'Mensaje', 'S', 1, 5, 5, 965, 520,
  'FEEPOB|HORPOB|USUPOB|CPTPOB|ESTPOB', 'Fecha|Hora|Usuario|Mensaje|Estado', '110|60|90|600|60', 'FEEPOB,HORPOB', '1');
INSERT INTO TXT (FRMTXT, NOMTXT, TABTXT, ORDTXT, TXTTXT, POXTXT, POYTXT, TAXTXT, TAYTXT, MAXTXT, TIPTXT, FORTXT, CARTXT, DEFTXT, LISTXT, VISTXT) VALUES
('M-POB', 'USUPOB', 2, 1, 'Usuario', 120, 20, 100, 25, 10, 'A', 'M', 'S', '!USUARIO', '', ''),
('M-POB', 'FEEPOB', 2, 2, 'Fecha', 380, 20, 120, 25, 10, 'F', '', 'S', '!HOY', '', ''),
('M-POB', 'ESTPOB', 2, 3, 'Estado (P pendiente)', 640, 20, 40, 25, 1, 'A', 'M', 'S', 'P', '', ''),
('M-POB', 'HORPOB', 2, 5, 'Hora', 10, 10, 10, 10, 8, 'N', '2', 'S', '', '', 'N'),
('M-POB', 'CPTPOB', 2, 4, 'Mensaje', 120, 55, 800, 25, 200, 'A', '', 'S', '', '', '');
INSERT INTO LBL (FRMLBL, NOMLBL, TABLBL, ORDLBL, POXLBL, POYLBL, TAXLBL, TAYLBL, TXTLBL, CARLBL) VALUES
('M-POB', 'L_USUPOB', 2, 1, 20, 20, 95, 25, 'Usuario', 'S'),
('M-POB', 'L_FEEPOB', 2, 2, 300, 20, 75, 25, 'Fecha', 'S'),
('M-POB', 'L_ESTPOB', 2, 3, 560, 20, 75, 25, 'Estado', 'S'),
('M-POB', 'L_CPTPOB', 2, 4, 20, 55, 95, 25, 'Mensaje', 'S');
INSERT INTO BOT (FRMBOT, NOMBOT, TABBOT, ORDBOT, POXBOT, POYBOT, TAXBOT, TAYBOT, TXTBOT, DEFBOT, CARBOT, FNOBOT, FTABOT)
  SELECT 'M-POB', NOMBOT, 0, ORDBOT, POXBOT, 575, 55, 40, TXTBOT, DEFBOT, 'S', 'Arial', 8 FROM BARRA;
INSERT IGNORE INTO FIC (CODFIC, TXTFIC, CLVFIC) VALUES ('POB', 'Mensajes de los usuarios', 'USUPOB,FEEPOB,HORPOB');

-- M-CO1: collections pending confirmation. ACUMULA holds the SQL condition on the receipts (CAR) to
-- collect; COBROS loads the pending ones into the user's CO1 rows (FUN-HAZ-COBROS), listed in grid CO1;
-- CONFIRMAR collects them (FUN-ACTUCO1PA1: a COB row each, which TR_COB_INS carries to its receipt).
INSERT IGNORE INTO FIC (CODFIC, TXTFIC, CLVFIC) VALUES
('CO1', 'Cobros pendientes de confirmar', 'USUCO1,CODCO1'),
('PA1', 'Pagos pendientes de confirmar', 'USUPA1,CODPA1'),
('CPR', 'Recibos de proveedores', 'DOCCPR,TIPCPR,CDPCPR,NRCCPR'),
('PAG', 'Pagos', 'DOCPAG,TIPPAG,CDPPAG,NRCPAG,ORDPAG'),
('CAP', 'Albaranes de proveedores', 'DOCCAP,TIPCAP,NUMCAP'),
('DAP', 'Líneas de albaranes de proveedores', 'DOCDAP,TIPDAP,CDPDAP,LINDAP'),
('CFP', 'Facturas de proveedores', 'DOCCFP,TIPCFP,NUMCFP'),
('DFP', 'Líneas de facturas de proveedores', 'DOCDFP,TIPDFP,CDPDFP,LINDFP'),
('DIE', 'Direcciones de entrega', 'CLIDIE,CODDIE'),
('CMED', 'Mediciones', 'NUMCMED'),
('DHO', 'Horas', 'CHODHO,LINDHO'),
('CFA', 'Partes de fabricación', 'DOCCFA,TIPCFA,NUMCFA'),
('DF1', 'Artículos fabricados', 'DOCDF1,TIPDF1,CFADF1,LINDF1'),
('DF2', 'Artículos consumidos', 'DOCDF2,TIPDF2,CFADF2,LINDF2');
INSERT INTO FRM (NOMFRM, TITFRM, TAXFRM, TAYFRM, TABFRM, TIPFRM, LISFRM, POSFRM) VALUES ('M-CO1', 'Cobros pendientes', 1000, 700, 0, 'U', 'N', '1');
INSERT INTO LBL (FRMLBL, NOMLBL, ORDLBL, POXLBL, POYLBL, TAXLBL, TAYLBL, TXTLBL, CARLBL) VALUES
('M-CO1', 'L_ACUMULA', 1, 20, 20, 150, 25, 'Recibos a cobrar', 'S');
INSERT INTO TXT (FRMTXT, NOMTXT, ORDTXT, TXTTXT, POXTXT, POYTXT, TAXTXT, TAYTXT, MAXTXT, TIPTXT, FORTXT, CARTXT, DEFTXT, ACTTXT) VALUES
('M-CO1', 'ACUMULA', 1, 'Condición de los recibos (CAR) a cobrar', 180, 20, 600, 25, 300, 'A', '', 'S', 'ESTCAR < ''X''', 'N');
INSERT INTO LIS (FRMLIS, NOMLIS, FICLIS, ORDLIS, POXLIS, POYLIS, TAXLIS, TAYLIS, TABLIS, SELLIS, NSELIS, TSELIS, CONLIS, CORLIS, CARLIS, INSLIS) VALUES
('M-CO1', 'CO1', 'CO1', 1, 20, 60, 950, 480, 0, 'DOCCO1|TIPCO1|CDCCO1|NRCCO1|CLICO1|VTOCO1|IRECO1|USUCO1',
  'Doc.|Tipo|Número|Recibo|Cliente|Vencimiento|Pendiente|Usuario', '60|50|90|60|80|110|110|0', 'USUCO1|''!USUARIO''', 'CODCO1', 'S', 'N');
INSERT INTO BOT (FRMBOT, NOMBOT, ORDBOT, POXBOT, POYBOT, TAXBOT, TAYBOT, TXTBOT, DEFBOT, CARBOT, ACCBOT) VALUES
('M-CO1', 'COBROS', 1, 800, 15, 160, 35, 'Cargar recibos', 'Carga los recibos pendientes que cumplen la condición', 'S', '(FUN-HAZ-COBROS=@ACUMULA)(FUN-ACTULISTAS=)'),
('M-CO1', 'CONFIRMAR', 3, 660, 600, 160, 45, 'Confirmar cobros', 'Cobra los recibos cargados (pasan a COB)', 'S', '(FUN-ACTUCO1PA1=E|01)(FUN-ACTULISTAS=)'),
('M-CO1', 'HER-SAL', 2, 840, 600, 120, 45, 'Salir', 'Volver', 'S', '');

-- U-MENSAJE: a message of the program (TITULO, MENSAJE), as the warranties of a customer (Garantias_Cdc).
INSERT INTO FRM (NOMFRM, TITFRM, TAXFRM, TAYFRM, TABFRM, TIPFRM, LISFRM, POSFRM) VALUES ('U-MENSAJE', 'Aviso', 800, 600, 0, 'U', 'N', '1');
INSERT INTO TXT (FRMTXT, NOMTXT, ORDTXT, TXTTXT, POXTXT, POYTXT, TAXTXT, TAYTXT, MAXTXT, TIPTXT, FORTXT, CARTXT, ACTTXT) VALUES
('U-MENSAJE', 'TITULO', 1, 'Título', 20, 20, 740, 30, 200, 'A', '', 'S', 'N'),
('U-MENSAJE', 'MENSAJE', 2, 'Mensaje', 20, 60, 740, 420, 9999, 'A', '', 'S', 'N');
INSERT INTO BOT (FRMBOT, NOMBOT, ORDBOT, POXBOT, POYBOT, TAXBOT, TAYBOT, TXTBOT, DEFBOT, CARBOT) VALUES
('U-MENSAJE', 'HER-SAL', 1, 640, 500, 120, 45, 'Salir', 'Volver', 'S');

-- M-CLI: sales of each month of a year (ANOEST) of the customer (FUN-MUESTRAMES, from M02).
INSERT INTO TXT (FRMTXT, NOMTXT, TABTXT, ORDTXT, TXTTXT, POXTXT, POYTXT, TAXTXT, TAYTXT, MAXTXT, TIPTXT, FORTXT, CARTXT) VALUES
('M-CLI', 'ANOEST', 2, 20, 'Año de las ventas por meses', 800, 30, 110, 25, 4, 'N', '0', 'S'),
('M-CLI', 'VENENE', 2, 21, 'Ventas de enero', 800, 65, 110, 25, 12, 'N', '2', 'S'),
('M-CLI', 'VENFEB', 2, 22, 'Ventas de febrero', 800, 100, 110, 25, 12, 'N', '2', 'S'),
('M-CLI', 'VENMAR', 2, 23, 'Ventas de marzo', 800, 135, 110, 25, 12, 'N', '2', 'S'),
('M-CLI', 'VENABR', 2, 24, 'Ventas de abril', 800, 170, 110, 25, 12, 'N', '2', 'S'),
('M-CLI', 'VENMAY', 2, 25, 'Ventas de mayo', 800, 205, 110, 25, 12, 'N', '2', 'S'),
('M-CLI', 'VENJUN', 2, 26, 'Ventas de junio', 800, 240, 110, 25, 12, 'N', '2', 'S'),
('M-CLI', 'VENJUL', 2, 27, 'Ventas de julio', 800, 275, 110, 25, 12, 'N', '2', 'S'),
('M-CLI', 'VENAGO', 2, 28, 'Ventas de agosto', 800, 310, 110, 25, 12, 'N', '2', 'S'),
('M-CLI', 'VENSEP', 2, 29, 'Ventas de septiembre', 800, 345, 110, 25, 12, 'N', '2', 'S'),
('M-CLI', 'VENOCT', 2, 30, 'Ventas de octubre', 800, 380, 110, 25, 12, 'N', '2', 'S'),
('M-CLI', 'VENNOV', 2, 31, 'Ventas de noviembre', 800, 415, 110, 25, 12, 'N', '2', 'S'),
('M-CLI', 'VENDIC', 2, 32, 'Ventas de diciembre', 800, 450, 110, 25, 12, 'N', '2', 'S');
INSERT INTO LBL (FRMLBL, NOMLBL, TABLBL, ORDLBL, POXLBL, POYLBL, TAXLBL, TAYLBL, TXTLBL, CARLBL)
  SELECT 'M-CLI', CONCAT('L_', NOMTXT), 2, ORDTXT, 720, POYTXT, 75, 25, IF(NOMTXT = 'ANOEST', 'Año', SUBSTRING(TXTTXT, 11)), 'S'
  FROM TXT WHERE FRMTXT = 'M-CLI' AND NOMTXT IN ('ANOEST', 'VENENE', 'VENFEB', 'VENMAR', 'VENABR', 'VENMAY', 'VENJUN', 'VENJUL', 'VENAGO', 'VENSEP', 'VENOCT', 'VENNOV', 'VENDIC');
INSERT INTO BOT (FRMBOT, NOMBOT, TABBOT, ORDBOT, POXBOT, POYBOT, TAXBOT, TAYBOT, TXTBOT, DEFBOT, CARBOT, ACCBOT) VALUES
('M-CLI', 'MESES', 2, 20, 720, 485, 190, 35, 'Ventas por meses', 'Ventas de cada mes del año', 'S', '(FUN-MUESTRAMES=@ANOEST|@CODCLI|CLI|)');

-- M-CA1: quick journal entries: the user's rows (CA1: date, debit or credit account, amount) become
-- entries of type TIPO when they balance (FUN-GRABAR-CA1).
INSERT INTO FRM (NOMFRM, TITFRM, TAXFRM, TAYFRM, TABFRM, TIPFRM, LISFRM, POSFRM) VALUES ('M-CA1', 'Asientos rápidos', 1000, 700, 0, 'U', 'N', '1');
INSERT INTO LBL (FRMLBL, NOMLBL, ORDLBL, POXLBL, POYLBL, TAXLBL, TAYLBL, TXTLBL, CARLBL) VALUES ('M-CA1', 'L_TIPO', 1, 20, 20, 150, 25, 'Tipo de asiento', 'S');
INSERT IGNORE INTO FIC (CODFIC, TXTFIC, CLVFIC) VALUES ('CA1', 'Apuntes rápidos', 'USUCA1,FECCA1,DEBCA1,HABCA1,IMPCA1');
INSERT INTO TXT (FRMTXT, NOMTXT, ORDTXT, TXTTXT, POXTXT, POYTXT, TAXTXT, TAYTXT, MAXTXT, TIPTXT, FORTXT, CARTXT, LISTXT, DEFTXT, VISTXT) VALUES
('M-CA1', 'TIPO', 1, 'Tipo de los asientos', 180, 20, 40, 25, 1, 'A', 'M', 'S', '', '', ''),
('M-CA1', 'USUCA1', 9, 'Usuario', 10, 10, 10, 10, 8, 'A', 'M', 'S', 'CA1', '!USUARIO', 'N'),
('M-CA1', 'FECCA1', 2, 'Fecha', 20, 540, 110, 25, 10, 'F', '', 'S', 'CA1', '', ''),
('M-CA1', 'DEBCA1', 3, 'Cuenta al debe', 140, 540, 110, 25, 10, 'A', '', 'S', 'CA1', '', ''),
('M-CA1', 'HABCA1', 4, 'Cuenta al haber', 260, 540, 110, 25, 10, 'A', '', 'S', 'CA1', '', ''),
('M-CA1', 'IMPCA1', 5, 'Importe', 380, 540, 100, 25, 12, 'N', '2', 'S', 'CA1', '', ''),
('M-CA1', 'CPTCA1', 6, 'Concepto', 490, 540, 50, 25, 2, 'A', '', 'S', 'CA1', '', ''),
('M-CA1', 'AMPCA1', 7, 'Ampliación', 550, 540, 250, 25, 35, 'A', '', 'S', 'CA1', '', ''),
('M-CA1', 'JUSCA1', 8, 'Justificante', 810, 540, 120, 25, 20, 'A', '', 'S', 'CA1', '', '');
INSERT INTO LIS (FRMLIS, NOMLIS, FICLIS, ORDLIS, POXLIS, POYLIS, TAXLIS, TAYLIS, TABLIS, SELLIS, NSELIS, TSELIS, CONLIS, CORLIS, CARLIS, INSLIS) VALUES
('M-CA1', 'CA1', 'CA1', 1, 20, 60, 950, 460, 0, 'FECCA1|DEBCA1|HABCA1|IMPCA1|CPTCA1|AMPCA1|JUSCA1|USUCA1',
  'Fecha|Debe|Haber|Importe|Concepto|Ampliación|Justificante|Usuario', '110|110|110|100|60|250|120|0', 'USUCA1|''!USUARIO''', 'FECCA1', 'S', 'N');
INSERT INTO BOT (FRMBOT, NOMBOT, ORDBOT, POXBOT, POYBOT, TAXBOT, TAYBOT, TXTBOT, DEFBOT, CARBOT, ACCBOT) VALUES
('M-CA1', 'GRABAR', 1, 800, 15, 160, 35, 'Grabar asientos', 'Graba los apuntes cuadrados como asientos', 'S', '(FUN-GRABAR-CA1=)'),
('M-CA1', 'HER-SAL', 2, 840, 600, 120, 45, 'Salir', 'Volver', 'S', '');

-- M-CAS: journal entries (CAS) with their lines (DAS); COPIAR copies the lines of entry ASIORIGEN of
-- the same type after the entry's own (FUN-COPIARASIE).
INSERT IGNORE INTO FIC (CODFIC, TXTFIC, CLVFIC) VALUES
('CAS', 'Asientos', 'TIPCAS,ASICAS'),
('DAS', 'Líneas de los asientos', 'TIPDAS,ASIDAS,LINDAS'),
('CFGDOC', 'Documentos escaneados', 'CODCFGDOC');
INSERT INTO FRM (NOMFRM, TITFRM, FICFRM, FI1FRM, FI2FRM, TAXFRM, TAYFRM, TABFRM, TAAFRM, PTXFRM, PTYFRM, TTXFRM, TTYFRM,
  TIPFRM, T00FRM, T01FRM, LISFRM, TALFRM, PLXFRM, PLYFRM, TLXFRM, TLYFRM, SELFRM, NSEFRM, TSEFRM, CORFRM, POSFRM) VALUES
('M-CAS', 'Asientos', 'CAS', 'asiento', 'asientos', 1000, 700, 2, 1, 5, 5, 985, 560,
  'M', 'Lista', 'Asiento', 'S', 1, 5, 5, 965, 520, 'TIPCAS|ASICAS|FECCAS|DIACAS|JUSCAS', 'Tipo|Asiento|Fecha|Diario|Justificante', '60|90|110|60|200', 'TIPCAS,ASICAS', '1');
INSERT INTO TXT (FRMTXT, NOMTXT, TABTXT, ORDTXT, TXTTXT, POXTXT, POYTXT, TAXTXT, TAYTXT, MAXTXT, TIPTXT, FORTXT, CARTXT, DEFTXT, LISTXT, VISTXT) VALUES
('M-CAS', 'TIPCAS', 2, 1, 'Tipo', 120, 20, 40, 25, 1, 'A', 'M', 'S', '', '', ''),
('M-CAS', 'ASICAS', 2, 2, 'Asiento', 250, 20, 100, 25, 7, 'N', '0', 'S', '', '', ''),
('M-CAS', 'FECCAS', 2, 3, 'Fecha', 450, 20, 110, 25, 10, 'F', '', 'S', '!HOY', '', ''),
('M-CAS', 'DIACAS', 2, 4, 'Diario', 650, 20, 60, 25, 3, 'A', 'M', 'S', 'APU', '', ''),
('M-CAS', 'DOCCAS', 2, 5, 'Documento', 120, 55, 60, 25, 3, 'A', 'M', 'S', '', '', ''),
('M-CAS', 'EORCAS', 2, 6, 'Emitida o recibida', 250, 55, 40, 25, 1, 'A', 'M', 'S', '', '', ''),
('M-CAS', 'NUMCAS', 2, 7, 'Número del documento', 450, 55, 100, 25, 7, 'N', '0', 'S', '', '', ''),
('M-CAS', 'JUSCAS', 2, 8, 'Justificante', 650, 55, 200, 25, 30, 'A', '', 'S', '', '', ''),
('M-CAS', 'CLACAS', 2, 9, 'Clave', 120, 90, 200, 25, 35, 'A', '', 'S', '', '', ''),
('M-CAS', 'ASIORIGEN', 2, 10, 'Asiento del que copiar las líneas', 650, 90, 100, 25, 7, 'N', '0', 'S', '', '', ''),
('M-CAS', 'TIPDAS', 2, 11, 'Tipo de la línea', 10, 10, 10, 10, 1, 'A', 'M', 'S', '@TIPCAS', 'DAS', 'N'),
('M-CAS', 'ASIDAS', 2, 12, 'Asiento de la línea', 10, 10, 10, 10, 7, 'N', '0', 'S', '@ASICAS', 'DAS', 'N'),
('M-CAS', 'LINDAS', 2, 13, 'Línea', 20, 495, 50, 25, 4, 'N', '0', 'S', '', 'DAS', ''),
('M-CAS', 'CUEDAS', 2, 14, 'Cuenta', 80, 495, 120, 25, 10, 'A', '', 'S', '', 'DAS', ''),
('M-CAS', 'COADAS', 2, 15, 'Debe (D) o haber (H)', 210, 495, 40, 25, 1, 'A', 'M', 'S', '', 'DAS', ''),
('M-CAS', 'IMPDAS', 2, 16, 'Importe', 260, 495, 110, 25, 12, 'N', '2', 'S', '', 'DAS', ''),
('M-CAS', 'CONDAS', 2, 17, 'Concepto', 380, 495, 50, 25, 3, 'N', '0', 'S', '', 'DAS', ''),
('M-CAS', 'AMPDAS', 2, 18, 'Ampliación', 440, 495, 300, 25, 35, 'A', '', 'S', '', 'DAS', '');
INSERT INTO LBL (FRMLBL, NOMLBL, TABLBL, ORDLBL, POXLBL, POYLBL, TAXLBL, TAYLBL, TXTLBL, CARLBL)
  SELECT 'M-CAS', CONCAT('L_', NOMTXT), 2, ORDTXT, POXTXT - 100, POYTXT, 95, 25, TXTTXT, 'S' FROM TXT WHERE FRMTXT = 'M-CAS' AND LISTXT = '';
INSERT INTO LIS (FRMLIS, NOMLIS, FICLIS, ORDLIS, POXLIS, POYLIS, TAXLIS, TAYLIS, TABLIS, SELLIS, NSELIS, TSELIS, CONLIS, CORLIS, CARLIS, ULTLIS) VALUES
('M-CAS', 'DAS', 'DAS', 1, 10, 125, 950, 360, 2, 'TIPDAS|ASIDAS|LINDAS|CUEDAS|COADAS|IMPDAS|CONDAS|AMPDAS', 'Tipo|Asiento|Línea|Cuenta|D/H|Importe|Concepto|Ampliación',
  '0|0|50|120|50|110|70|300', 'TIPDAS|''@TIPCAS''|ASIDAS|@ASICAS', 'LINDAS', 'S', 'IMPDAS');
INSERT INTO BOT (FRMBOT, NOMBOT, TABBOT, ORDBOT, POXBOT, POYBOT, TAXBOT, TAYBOT, TXTBOT, DEFBOT, CARBOT, FNOBOT, FTABOT)
  SELECT 'M-CAS', NOMBOT, 0, ORDBOT, POXBOT, 575, 55, 40, TXTBOT, DEFBOT, 'S', 'Arial', 8 FROM BARRA;
INSERT INTO BOT (FRMBOT, NOMBOT, TABBOT, ORDBOT, POXBOT, POYBOT, TAXBOT, TAYBOT, TXTBOT, DEFBOT, CARBOT, ACCBOT) VALUES
('M-CAS', 'COPIAR', 2, 20, 780, 88, 180, 30, 'Copiar líneas', 'Copia las líneas del asiento de origen', 'S', '(FUN-COPIARASIE=@TIPCAS|@ASICAS|@FECCAS|@DIACAS|@TIPCAS|@ASIORIGEN|)');

-- M-CFGDOC: the layouts of the scanned documents; CARGAR puts the text of a scanned document (.TXT)
-- in DOCUMENTO to find the data in it (FUN-DOCESCANEA).
INSERT INTO FRM (NOMFRM, TITFRM, FICFRM, FI1FRM, FI2FRM, TAXFRM, TAYFRM, TABFRM, TAAFRM, PTXFRM, PTYFRM, TTXFRM, TTYFRM,
  TIPFRM, T00FRM, T01FRM, LISFRM, TALFRM, PLXFRM, PLYFRM, TLXFRM, TLYFRM, SELFRM, NSEFRM, TSEFRM, CORFRM, POSFRM) VALUES
('M-CFGDOC', 'Documentos escaneados', 'CFGDOC', 'documento', 'documentos', 1000, 700, 2, 1, 5, 5, 985, 560,
  'M', 'Lista', 'Documento', 'S', 1, 5, 5, 965, 520, 'CODCFGDOC|DOCCFGDOC|SIGCFGDOC', 'Código|Documento|Firma', '90|90|400', 'CODCFGDOC', '1');
INSERT INTO TXT (FRMTXT, NOMTXT, TABTXT, ORDTXT, TXTTXT, POXTXT, POYTXT, TAXTXT, TAYTXT, MAXTXT, TIPTXT, FORTXT, CARTXT) VALUES
('M-CFGDOC', 'CODCFGDOC', 2, 1, 'Código', 150, 20, 100, 25, 6, 'N', '0', 'S'),
('M-CFGDOC', 'DOCCFGDOC', 2, 2, 'Documento (FAC, ALB...)', 150, 55, 60, 25, 3, 'A', 'M', 'S'),
('M-CFGDOC', 'DOCUMENTO', 2, 3, 'Documento escaneado', 150, 90, 800, 430, 9999, 'A', '', 'S');
INSERT INTO LBL (FRMLBL, NOMLBL, TABLBL, ORDLBL, POXLBL, POYLBL, TAXLBL, TAYLBL, TXTLBL, CARLBL)
  SELECT 'M-CFGDOC', CONCAT('L_', NOMTXT), 2, ORDTXT, 20, POYTXT, 120, 25, TXTTXT, 'S' FROM TXT WHERE FRMTXT = 'M-CFGDOC';
INSERT INTO BOT (FRMBOT, NOMBOT, TABBOT, ORDBOT, POXBOT, POYBOT, TAXBOT, TAYBOT, TXTBOT, DEFBOT, CARBOT, FNOBOT, FTABOT)
  SELECT 'M-CFGDOC', NOMBOT, 0, ORDBOT, POXBOT, 575, 55, 40, TXTBOT, DEFBOT, 'S', 'Arial', 8 FROM BARRA;
INSERT INTO BOT (FRMBOT, NOMBOT, TABBOT, ORDBOT, POXBOT, POYBOT, TAXBOT, TAYBOT, TXTBOT, DEFBOT, CARBOT, ACCBOT) VALUES
('M-CFGDOC', 'CARGAR', 2, 20, 780, 20, 180, 30, 'Cargar documento', 'Carga el texto de un documento escaneado', 'S', '(FUN-DOCESCANEA=)');

-- M-CFGEXP: the export definitions of the tab-separated export (FR_IMPRIMIR, Exportar_Tab): of a listing's
-- file (CODCFGEXP), for a user or XTODOS, the fields exported (CAMCFGEXP) and their column titles
-- (COLCFGEXP), each a list separated by commas. The export opens it to create one, or to pick one.
INSERT INTO FRM (NOMFRM, TITFRM, FICFRM, FI1FRM, FI2FRM, TAXFRM, TAYFRM, TABFRM, TAAFRM, PTXFRM, PTYFRM, TTXFRM, TTYFRM,
  TIPFRM, T00FRM, T01FRM, LISFRM, TALFRM, PLXFRM, PLYFRM, TLXFRM, TLYFRM, SELFRM, NSEFRM, TSEFRM, CORFRM, POSFRM) VALUES
('M-CFGEXP', 'Definiciones de exportación', 'CFGEXP', 'definición', 'definiciones', 1000, 700, 2, 1, 5, 5, 985, 560,
  'M', 'Lista', 'Definición', 'S', 1, 5, 5, 965, 520, 'CODCFGEXP|USUCFGEXP|LINCFGEXP|NOMCFGEXP', 'Fichero|Usuario|Línea|Nombre', '120|100|60|350', 'CODCFGEXP,USUCFGEXP,LINCFGEXP', '1');
INSERT INTO TXT (FRMTXT, NOMTXT, TABTXT, ORDTXT, TXTTXT, POXTXT, POYTXT, TAXTXT, TAYTXT, MAXTXT, TIPTXT, FORTXT, CARTXT, DEFTXT) VALUES
('M-CFGEXP', 'CODCFGEXP', 2, 1, 'Fichero', 150, 20, 150, 25, 15, 'A', 'M', 'S', ''),
('M-CFGEXP', 'USUCFGEXP', 2, 2, 'Usuario (XTODOS: todos)', 150, 55, 120, 25, 10, 'A', 'M', 'S', '!USUARIO'),
('M-CFGEXP', 'LINCFGEXP', 2, 3, 'Línea', 150, 90, 60, 25, 4, 'N', '0', 'S', '(FUN-CALCOPERAC=(FUN-CALCULAMAX=CFGEXP|LINCFGEXP|)|+|1)'),
('M-CFGEXP', 'NOMCFGEXP', 2, 4, 'Nombre', 150, 125, 400, 25, 35, 'A', '', 'S', ''),
('M-CFGEXP', 'CAMCFGEXP', 2, 5, 'Campos', 150, 160, 800, 150, 9999, 'A', '', 'S', ''),
('M-CFGEXP', 'COLCFGEXP', 2, 6, 'Títulos de las columnas', 150, 320, 800, 150, 9999, 'A', '', 'S', '');
INSERT INTO LBL (FRMLBL, NOMLBL, TABLBL, ORDLBL, POXLBL, POYLBL, TAXLBL, TAYLBL, TXTLBL, CARLBL)
  SELECT 'M-CFGEXP', CONCAT('L_', NOMTXT), 2, ORDTXT, 20, POYTXT, 120, 25, TXTTXT, 'S' FROM TXT WHERE FRMTXT = 'M-CFGEXP';
INSERT INTO BOT (FRMBOT, NOMBOT, TABBOT, ORDBOT, POXBOT, POYBOT, TAXBOT, TAYBOT, TXTBOT, DEFBOT, CARBOT, FNOBOT, FTABOT)
  SELECT 'M-CFGEXP', NOMBOT, 0, ORDBOT, POXBOT, 575, 55, 40, TXTBOT, DEFBOT, 'S', 'Arial', 8 FROM BARRA;
INSERT IGNORE INTO FIC (CODFIC, TXTFIC, CLVFIC) VALUES ('CFGEXP', 'Definiciones de exportación', 'CODCFGEXP,USUCFGEXP,LINCFGEXP');

-- M-CEN: ENTREGAR serves the customer's pending orders with the delivery (FUN-PROCESAENT); what is
-- left over goes to a delivery note of the customer, whose number shows in VA2CPC.
INSERT INTO TXT (FRMTXT, NOMTXT, TABTXT, ORDTXT, TXTTXT, POXTXT, POYTXT, TAXTXT, TAYTXT, MAXTXT, TIPTXT, FORTXT, CARTXT) VALUES
('M-CEN', 'VA2CPC', 2, 20, 'Albarán de la entrega', 800, 140, 100, 25, 7, 'N', '0', 'S');
INSERT INTO BOT (FRMBOT, NOMBOT, TABBOT, ORDBOT, POXBOT, POYBOT, TAXBOT, TAYBOT, TXTBOT, DEFBOT, CARBOT, ACCBOT) VALUES
('M-CEN', 'ENTREGAR', 2, 21, 800, 95, 150, 40, 'Servir pedidos', 'Sirve con la entrega los pedidos pendientes del cliente', 'S', '(FUN-PROCESAENT=@NUMCEN|)');

-- M-CRR: receptions of goods from suppliers (CRR), their lines (grid DRR); RECIBIR receives with them
-- the supplier's pending orders (FUN-PROCESAREC) into a supplier delivery note (VA2CPP, then VA3CRR).
INSERT INTO FRM (NOMFRM, TITFRM, FICFRM, FI1FRM, FI2FRM, TAXFRM, TAYFRM, TABFRM, TAAFRM, PTXFRM, PTYFRM, TTXFRM, TTYFRM,
  TIPFRM, T00FRM, T01FRM, LISFRM, TALFRM, PLXFRM, PLYFRM, TLXFRM, TLYFRM, SELFRM, NSEFRM, TSEFRM, CORFRM, POSFRM) VALUES
('M-CRR', 'Recepciones', 'CRR', 'recepción', 'recepciones', 1000, 700, 2, 1, 5, 5, 985, 560,
  'M', 'Lista', 'Recepción', 'S', 1, 5, 5, 965, 520, 'NUMCRR|FECCRR|PROCRR|VA3CRR', 'Número|Fecha|Proveedor|Albarán', '90|110|80|90', 'NUMCRR', '1');
INSERT INTO TXT (FRMTXT, NOMTXT, TABTXT, ORDTXT, TXTTXT, POXTXT, POYTXT, TAXTXT, TAYTXT, MAXTXT, TIPTXT, FORTXT, CARTXT, DEFTXT, LISTXT, VISTXT, MIVTXT) VALUES
('M-CRR', 'NUMCRR', 2, 1, 'Número', 120, 20, 100, 25, 7, 'N', '0', 'S', '', '', '', '1'),
('M-CRR', 'FECCRR', 2, 2, 'Fecha', 380, 20, 120, 25, 10, 'F', '', 'S', '!HOY', '', '', ''),
('M-CRR', 'PROCRR', 2, 3, 'Proveedor', 580, 20, 80, 25, 6, 'N', '0', 'S', '', '', '', ''),
('M-CRR', 'DIECRR', 2, 4, 'Dirección', 120, 55, 60, 25, 4, 'N', '0', 'S', '1', '', '', ''),
('M-CRR', 'SRECRR', 2, 5, 'Su referencia', 380, 55, 200, 25, 30, 'A', '', 'S', '', '', '', ''),
('M-CRR', 'VA0CRR', 2, 6, 'Documento recibido', 120, 90, 60, 25, 3, 'A', 'M', 'S', '', '', '', ''),
('M-CRR', 'VA1CRR', 2, 7, 'Tipo', 250, 90, 40, 25, 1, 'A', 'M', 'S', '', '', '', ''),
('M-CRR', 'VA3CRR', 2, 8, 'Albarán', 380, 90, 100, 25, 7, 'N', '0', 'S', '', '', '', ''),
('M-CRR', 'VA2CPP', 2, 9, 'Albarán del proveedor al que recibir', 800, 140, 100, 25, 7, 'N', '0', 'S', '', '', '', ''),
('M-CRR', 'NUMDRR', 2, 10, 'Número de la línea', 10, 10, 10, 10, 7, 'N', '0', 'S', '@NUMCRR', 'DRR', 'N', ''),
('M-CRR', 'LINDRR', 2, 11, 'Línea', 20, 495, 50, 25, 4, 'N', '0', 'S', '(FUN-CALCOPERAC=(FUN-CALCMAXLIN=DRR|LINDRR)|+|1)', 'DRR', '', ''),
('M-CRR', 'ARTDRR', 2, 12, 'Artículo', 80, 495, 120, 25, 15, 'A', 'M', 'S', '', 'DRR', '', '-'),
('M-CRR', 'DESDRR', 2, 13, 'Descripción', 210, 495, 300, 25, 50, 'A', 'M', 'S', '', 'DRR', '', ''),
('M-CRR', 'CANDRR', 2, 14, 'Cantidad', 520, 495, 90, 25, 10, 'N', '3', 'S', '', 'DRR', '', ''),
('M-CRR', 'PESDRR', 2, 15, 'Peso', 620, 495, 90, 25, 10, 'N', '3', 'S', '', 'DRR', '', ''),
('M-CRR', 'LOTDRR', 2, 16, 'Lote', 720, 495, 100, 25, 20, 'A', '', 'S', '', 'DRR', '', ''),
('M-CRR', 'ALMDRR', 2, 17, 'Almacén', 830, 495, 60, 25, 4, 'N', '0', 'S', '1', 'DRR', '', '');
INSERT INTO LBL (FRMLBL, NOMLBL, TABLBL, ORDLBL, POXLBL, POYLBL, TAXLBL, TAYLBL, TXTLBL, CARLBL)
  SELECT 'M-CRR', CONCAT('L_', NOMTXT), 2, ORDTXT, POXTXT - 100, POYTXT, 95, 25, TXTTXT, 'S' FROM TXT WHERE FRMTXT = 'M-CRR' AND LISTXT = '' AND NOMTXT <> 'VA2CPP';
INSERT INTO LIS (FRMLIS, NOMLIS, FICLIS, ORDLIS, POXLIS, POYLIS, TAXLIS, TAYLIS, TABLIS, SELLIS, NSELIS, TSELIS, CONLIS, CORLIS, CARLIS, ULTLIS) VALUES
('M-CRR', 'DRR', 'DRR', 1, 10, 125, 950, 360, 2, 'NUMDRR|LINDRR|ARTDRR|DESDRR|CANDRR|PESDRR|LOTDRR|ALMDRR',
  'Número|Línea|Artículo|Descripción|Cantidad|Peso|Lote|Almacén', '0|50|120|300|90|90|100|60', 'NUMDRR|@NUMCRR', 'LINDRR', 'S', 'CANDRR');
INSERT INTO BOT (FRMBOT, NOMBOT, TABBOT, ORDBOT, POXBOT, POYBOT, TAXBOT, TAYBOT, TXTBOT, DEFBOT, CARBOT, FNOBOT, FTABOT)
  SELECT 'M-CRR', NOMBOT, 0, ORDBOT, POXBOT, 575, 55, 40, TXTBOT, DEFBOT, 'S', 'Arial', 8 FROM BARRA;
INSERT INTO BOT (FRMBOT, NOMBOT, TABBOT, ORDBOT, POXBOT, POYBOT, TAXBOT, TAYBOT, TXTBOT, DEFBOT, CARBOT, ACCBOT) VALUES
('M-CRR', 'RECIBIR', 2, 20, 800, 95, 150, 40, 'Recibir pedidos', 'Recibe con la recepción los pedidos pendientes del proveedor', 'S', '(FUN-PROCESAREC=)');
INSERT IGNORE INTO FIC (CODFIC, TXTFIC, CLVFIC) VALUES ('CRR', 'Recepciones', 'NUMCRR');

-- The main screen opens the screens of collections, accounting and receptions.
INSERT INTO BOT (FRMBOT, NOMBOT, ORDBOT, POXBOT, POYBOT, TAXBOT, TAYBOT, TXTBOT, DEFBOT, ENLBOT, CARBOT) VALUES
('PRINCIPAL', 'COBROS', 40, 225, 243, 175, 50, 'Cobros pendientes', 'Recibos de clientes a cobrar', 'M-CO1', 'S'),
('PRINCIPAL', 'ASIRAPIDOS', 41, 410, 243, 175, 50, 'Asientos rápidos', 'Apuntes rápidos que pasan a asientos', 'M-CA1', 'S'),
('PRINCIPAL', 'ASIENTOS', 42, 595, 243, 175, 50, 'Asientos', 'Asientos con sus líneas', 'M-CAS', 'S'),
('PRINCIPAL', 'DOCESCAN', 43, 780, 243, 175, 50, 'Documentos escaneados', 'Datos de los documentos escaneados', 'M-CFGDOC', 'S'),
('PRINCIPAL', 'RECEPCIONES', 44, 780, 187, 175, 50, 'Recepciones', 'Recepciones de mercancía de proveedores', 'M-CRR', 'S');
