Imports System.Net

Module FtpBraletro

    ''' <summary>
    ''' Set by ConectaFtp after a successful InternetConnect and cleared by Desconecta or by a
    ''' failed connect. Get_Fic and Put_Fic transfer nothing unless it is True. Abre_Internet
    ''' returns at once when it is True, and ftp_borra and ftp_renombra reconnect with the main
    ''' account when it is False.
    ''' </summary>
    Dim bActiveSession As Boolean
    ''' <summary>
    ''' WinINet session handle from InternetOpen, where 0 means none. ConectaFtp connects only when
    ''' it is nonzero, so Abre_Internet must run before ConectaFtp. Desconecta leaves this handle
    ''' open, and the next Abre_Internet without an active session closes it and creates a new one.
    ''' </summary>
    Dim hOpen As Integer
    ''' <summary>
    ''' FTP connection handle from InternetConnect, used by every directory, listing and transfer
    ''' call in this module. Desconecta closes it and sets it back to 0.
    ''' </summary>
    Dim hConnection As Integer
    ''' <summary>
    ''' Transfer type given to FtpGetFile and FtpPutFile. The entry points set it to 2, the WinINet
    ''' binary transfer type, so archives and executables are sent byte for byte.
    ''' </summary>
    Dim dwType As Integer
    ''' <summary>
    ''' Filled by ftp_dir. Each listing replaces both collections with new ones and adds a name and
    ''' its attributes at the same position, so index n of one matches index n of the other. ftp_dir
    ''' returns the name collection itself. Because the next listing assigns a new collection
    ''' instead of clearing this one, a collection already returned to a caller does not change.
    ''' </summary>
    Dim EnumItemNameBag As New Collection
    Dim EnumItemAttributeBag As New Collection

    ''' <summary>
    ''' Publishes from this machine to the FTP server. With Listados True it asks for two file
    ''' patterns and uploads the matching report files from the shared folder. Otherwise it asks for
    ''' an update type and copies configuration tables from CONFIG into CONFIGCLI. It then packages
    ''' files with the ARJ archiver and uploads them, and for types 1 and 3 it also sends the
    ''' executable through Subir_Ficheros_ConfigCLI. Type 2 only copies the tables. Any other
    ''' answer, including a cancelled prompt, reaches the end without uploading program files.
    ''' </summary>
    Sub Envia_Braletro(ByVal Listados As Boolean, IdPanta As Short)
        Dim s As String
        Dim ok As Boolean
        Dim FtpError As Boolean
        Dim ArjS7 As String
        Dim ArjRDL As String
        Dim ArjCOPY As String
        Dim Compartido As String

        'Abre a nivel de proceso
        FtpError = False

        ' Zeroing the handles and the session flag makes the next Abre_Internet open a new WinINet
        ' session instead of reusing one. dwType 2 selects binary transfers for every Put_Fic
        ' below.
        bActiveSession = False
        hOpen = 0
        hConnection = 0
        dwType = 2
        ' Defaults offered in the two pattern prompts. According to the prompt text, a pattern
        ' such as *. uploads nothing and ART*.RPT limits the upload to matching report names.
        ArjS7 = "*.RPT"
        ArjRDL = "*.RDL"

        ' ArjCOPY stays empty on the Listados path, so none of the later tests against 1, 2 or 3
        ' pass there, including the executable upload after SUBE_EXE.
        ArjCOPY = ""

        ' La carpeta compartida de la que se publica es la que indica la línea COMPARTIDO|carpeta de CONFIG.TXT
        Compartido = Config("COMPARTIDO|")
        ' Without a COMPARTIDO| line a fixed network share is used; otherwise element 2 of what
        ' Get_Campos returns for that line becomes the folder. Compartido is used only as the
        ' source folder handed to Subir_Ficheros_ConfigCLI.
        If Compartido = "" Then Compartido = "\\SERVIDORHP2022\COMPARTIDO" Else Compartido = Get_Campos(Compartido)(2)

        ' Development shortcut for a normal publish. When the user accepts (the default button is
        ' No), only the executable built in the release folder is sent, through
        ' Envia_Abe_Braletro, and the rest of this method is skipped. Ultima_Modif supplies the
        ' timestamp shown in the question.
        If Glo_Desarrollo And Not (Listados) Then
            s = "C:\PUNTONET\00_FORM11\BIN\RELEASE\ZENVAVIK.EXE"
            If vbYes = MsgBox("¿Deseas enviar " & s & " " & Ultima_Modif(s) & " ?", vbYesNo + vbDefaultButton2) Then
                Envia_Abe_Braletro(IdPanta)
                Exit Sub
            End If
        End If

        Cursor.Current = Cursors.WaitCursor

        ' InputBox returns an empty string when cancelled, and that empty pattern is passed on
        ' unchanged to Subir_Ficheros_ConfigCLI for that folder.
        If Listados Then
            ArjS7 = InputBox("Indica Patrón para BRALETRO-S7" & vbCrLf & vbCrLf &
                             "  *.- no subir nada" & vbCrLf & vbCrLf &
                             "  ART*.RPT sólo artículos",
                             "Patrón BRALETRO-S7", ArjS7)
            ArjRDL = InputBox("Indica Patrón para BRALETRO-10" & vbCrLf & vbCrLf &
                              "  *.- no subir nada" & vbCrLf & vbCrLf &
                              "  ART*.RDL sólo artículos",
                              "Patrón BRALETRO-10", ArjRDL)
        Else

            ' Preset so that option 3, configuration plus executable, is the default answer shown
            ' in the box.
            ArjCOPY = "3"
            ArjCOPY = InputBox("ACTUALIZAR" & vbCrLf & vbCrLf &
                               "1:Todo (ConfigCLI, Config.Mdb, EXE)" & vbCrLf & vbCrLf &
                               "2:Sólo ConfigCLI, SIN EXE" & vbCrLf & vbCrLf &
                               "3:ConfigCLI + EXE",
                               "TIPO DE ACTUALIZACIÓN", ArjCOPY)

            ' Writes the current time into DEFTXT of the TXT row U-ACERCADE/MODCONFIG. The server
            ' formats getdate() as yyyyMMddHHmmssffff, and the substrings pick characters 7-8,
            ' 5-6, 1-4, 9-10 and 11-12, so yyyyMMddHHmm becomes ' * dd/MM/yyyy  HH:mm * '. It runs
            ' for every answer to the prompt, before the table copy and even when the copy is
            ' skipped.
            Datos.Sql("DECLARE @FECHACOMP AS VARCHAR(20) SET @FECHACOMP = format(getdate(),'yyyyMMddHHmmssffff') UPDATE TXT SET DEFTXT = ' * ' + SUBSTRING(@FECHACOMP,7,2) + '/' +  SUBSTRING(@FECHACOMP,5,2) + '/' +  SUBSTRING(@FECHACOMP,1,4) + '  ' + SUBSTRING(@FECHACOMP,9,2) + ':' + SUBSTRING(@FECHACOMP,11,2) + ' * ' WHERE FRMTXT = 'U-ACERCADE' AND NOMTXT = 'MODCONFIG'", Config_ConnSql, False, True)

            '*** Actualización de tablas de relaciones (es necesario hacerlo aunque se ejecute ACTMDB posteriormente)
            If ArjCOPY = "1" Or ArjCOPY = "2" Or ArjCOPY = "3" Then
                ' AME, COL and FIC only receive keys that are missing from CONFIGCLI. Rows that
                ' already exist are neither updated nor deleted here.
                Datos.Sql("INSERT INTO CONFIGCLI.DBO.AME SELECT X.* FROM CONFIG..AME X LEFT OUTER JOIN CONFIGCLI.DBO.AME Y ON X.CODAME = Y.CODAME WHERE Y.CODAME IS NULL", Config_ConnSql, False, True)
                Datos.Sql("INSERT INTO CONFIGCLI.DBO.COL SELECT X.* FROM CONFIG..COL X LEFT OUTER JOIN CONFIGCLI.DBO.COL Y ON X.FICCOL = Y.FICCOL AND X.NOMCOL = Y.NOMCOL WHERE Y.FICCOL IS NULL", Config_ConnSql, False, True)
                Datos.Sql("INSERT INTO CONFIGCLI.DBO.FIC SELECT X.* FROM CONFIG..FIC X LEFT OUTER JOIN CONFIGCLI.DBO.FIC Y ON X.CODFIC = Y.CODFIC WHERE Y.CODFIC IS NULL", Config_ConnSql, False, True)

                ' FRM, BOT, LBL, LIS, TXT, CUA and GRA follow the same three steps. First,
                ' CONFIGCLI rows whose key no longer exists in CONFIG are deleted. Next, CONFIG
                ' rows missing from CONFIGCLI are inserted. Last, rows whose UFM stamp differs are
                ' overwritten. The delete looks only at the key, so a form marked ESTFRM 'X' in
                ' CONFIG that is already in CONFIGCLI stays there, while the insert and the FRM
                ' update skip it.
                Datos.Sql("DELETE D FROM CONFIGCLI.DBO.FRM D LEFT OUTER JOIN CONFIG.DBO.FRM OK ON D.NOMFRM = OK.NOMFRM WHERE OK.NOMFRM IS NULL", Config_ConnSql, False, True)
                Datos.Sql("INSERT INTO CONFIGCLI.DBO.FRM SELECT OK.* FROM CONFIG..FRM OK LEFT OUTER JOIN CONFIGCLI.DBO.FRM D ON D.NOMFRM = OK.NOMFRM WHERE D.NOMFRM IS NULL AND OK.ESTFRM <> 'X'", Config_ConnSql, False, True)
                ' A row is copied when its stamp differs, or when the CONFIG stamp equals today's
                ' yyyyMMdd. Two rows both stamped today are copied again on every publish that
                ' day, so several edits made on the same day all reach CONFIGCLI. Two rows both
                ' stamped with an earlier, equal day are left alone.
                Datos.Sql("UPDATE CONFIGCLI.DBO.FRM SET AACFRM=OK.AACFRM, AAGFRM=OK.AAGFRM, AATFRM=OK.AATFRM, ABRFRM=OK.ABRFRM, ACIFRM=OK.ACIFRM, ACLFRM=OK.ACLFRM, ACVFRM=OK.ACVFRM, ADGFRM=OK.ADGFRM, AFAFRM=OK.AFAFRM, AFBFRM=OK.AFBFRM, AFMFRM=OK.AFMFRM, AIAFRM=OK.AIAFRM, AIBFRM=OK.AIBFRM, AIMFRM=OK.AIMFRM, ATAFRM=OK.ATAFRM, AVIFRM=OK.AVIFRM, CFLFRM=OK.CFLFRM, CFOFRM=OK.CFOFRM, CFSFRM=OK.CFSFRM, CFTFRM=OK.CFTFRM, CLLFRM=OK.CLLFRM, CLSFRM=OK.CLSFRM, CLTFRM=OK.CLTFRM, COFFRM=OK.COFFRM, COLFRM=OK.COLFRM, CONFRM=OK.CONFRM, CORFRM=OK.CORFRM, CSSFRM=OK.CSSFRM, DATFRM=OK.DATFRM, ESTFRM=OK.ESTFRM, FI1FRM=OK.FI1FRM, FI2FRM=OK.FI2FRM, FICFRM=OK.FICFRM, FNOFRM=OK.FNOFRM, FOAFRM=OK.FOAFRM, FOBFRM=OK.FOBFRM, FOCFRM=OK.FOCFRM, FOMFRM=OK.FOMFRM, FSEFRM=OK.FSEFRM, FTAFRM=OK.FTAFRM, FTIFRM=OK.FTIFRM, HTMLFRM=OK.HTMLFRM, IMAFRM=OK.IMAFRM, LISFRM=OK.LISFRM, NSEFRM=OK.NSEFRM, PA1FRM=OK.PA1FRM, PA2FRM=OK.PA2FRM, PASFRM=OK.PASFRM, PLXFRM=OK.PLXFRM, PLYFRM=OK.PLYFRM, POSFRM=OK.POSFRM, POXFRM=OK.POXFRM, POYFRM=OK.POYFRM, PTXFRM=OK.PTXFRM, PTYFRM=OK.PTYFRM, SELFRM=OK.SELFRM, SEUFRM=OK.SEUFRM, T00FRM=OK.T00FRM, T01FRM=OK.T01FRM, T02FRM=OK.T02FRM, T03FRM=OK.T03FRM, T04FRM=OK.T04FRM, T05FRM=OK.T05FRM, T06FRM=OK.T06FRM, T07FRM=OK.T07FRM, T08FRM=OK.T08FRM, T09FRM=OK.T09FRM, T10FRM=OK.T10FRM, T11FRM=OK.T11FRM, T12FRM=OK.T12FRM, T13FRM=OK.T13FRM, T14FRM=OK.T14FRM, T15FRM=OK.T15FRM, T16FRM=OK.T16FRM, T17FRM=OK.T17FRM, T18FRM=OK.T18FRM, T19FRM=OK.T19FRM, T20FRM=OK.T20FRM, TAAFRM=OK.TAAFRM, TABFRM=OK.TABFRM, TALFRM=OK.TALFRM, TAXFRM=OK.TAXFRM, TAYFRM=OK.TAYFRM, TECFRM=OK.TECFRM, TIPFRM=OK.TIPFRM, TITFRM=OK.TITFRM, TLXFRM=OK.TLXFRM, TLYFRM=OK.TLYFRM, TSEFRM=OK.TSEFRM, TTXFRM=OK.TTXFRM, TTYFRM=OK.TTYFRM, UFMFRM=OK.UFMFRM FROM CONFIG.DBO.FRM OK INNER JOIN CONFIGCLI.DBO.FRM D ON D.NOMFRM = OK.NOMFRM WHERE (OK.UFMFRM <> D.UFMFRM OR OK.UFMFRM = FORMAT(getdate(), 'yyyyMMdd')) AND OK.ESTFRM <> 'X'", Config_ConnSql, False, True)

                Datos.Sql("DELETE D FROM CONFIGCLI.DBO.BOT D LEFT OUTER JOIN CONFIG.DBO.BOT OK ON D.FRMBOT = OK.FRMBOT AND D.NOMBOT = OK.NOMBOT WHERE OK.FRMBOT IS NULL", Config_ConnSql, False, True)
                ' Child rows are inserted only when their form exists in CONFIG..FRM and is not
                ' marked ESTFRM 'X'. The update for the same table has no ESTFRM filter, so
                ' existing rows of such forms are still refreshed.
                Datos.Sql("INSERT INTO CONFIGCLI.DBO.BOT SELECT OK.* FROM CONFIG..BOT OK INNER JOIN CONFIG..FRM ON OK.FRMBOT = FRM.NOMFRM LEFT OUTER JOIN CONFIGCLI.DBO.BOT D ON D.FRMBOT = OK.FRMBOT AND D.NOMBOT = OK.NOMBOT WHERE D.FRMBOT IS NULL AND FRM.ESTFRM <> 'X'", Config_ConnSql, False, True)
                Datos.Sql("UPDATE CONFIGCLI.DBO.BOT SET AC1BOT=OK.AC1BOT, ACCBOT=OK.ACCBOT, ACTBOT=OK.ACTBOT, APPBOT=OK.APPBOT, BORBOT=OK.BORBOT, CAMBOT=OK.CAMBOT, CARBOT=OK.CARBOT, COFBOT=OK.COFBOT, COLBOT=OK.COLBOT, CSSBOT=OK.CSSBOT, DEFBOT=OK.DEFBOT, DIVBOT=OK.DIVBOT, ENLBOT=OK.ENLBOT, FNOBOT=OK.FNOBOT, FORBOT=OK.FORBOT, FTABOT=OK.FTABOT, FTIBOT=OK.FTIBOT, HTMLBOT=OK.HTMLBOT, IMABOT=OK.IMABOT, MAXBOT=OK.MAXBOT, MODBOT=OK.MODBOT, ORDBOT=OK.ORDBOT, ORTBOT=OK.ORTBOT, PASBOT=OK.PASBOT, POXBOT=OK.POXBOT, POYBOT=OK.POYBOT, TABBOT=OK.TABBOT, TAXBOT=OK.TAXBOT, TAYBOT=OK.TAYBOT, TIPBOT=OK.TIPBOT, TXTBOT=OK.TXTBOT, UFMBOT=OK.UFMBOT, VISBOT=OK.VISBOT FROM CONFIG.DBO.BOT OK INNER JOIN CONFIGCLI.DBO.BOT D ON D.FRMBOT = OK.FRMBOT AND D.NOMBOT = OK.NOMBOT WHERE (OK.UFMBOT <> D.UFMBOT OR OK.UFMBOT = FORMAT(getdate(), 'yyyyMMdd'))", Config_ConnSql, False, True)

                Datos.Sql("DELETE D FROM CONFIGCLI.DBO.LBL D LEFT OUTER JOIN CONFIG.DBO.LBL OK ON D.FRMLBL = OK.FRMLBL AND D.NOMLBL = OK.NOMLBL WHERE OK.FRMLBL IS NULL", Config_ConnSql, False, True)
                Datos.Sql("INSERT INTO CONFIGCLI.DBO.LBL SELECT OK.* FROM CONFIG..LBL OK INNER JOIN CONFIG..FRM ON OK.FRMLBL = FRM.NOMFRM LEFT OUTER JOIN CONFIGCLI.DBO.LBL D ON D.FRMLBL = OK.FRMLBL AND D.NOMLBL = OK.NOMLBL WHERE D.FRMLBL IS NULL AND FRM.ESTFRM <> 'X'", Config_ConnSql, False, True)
                Datos.Sql("UPDATE CONFIGCLI.DBO.LBL SET AJULBL=OK.AJULBL, APPLBL=OK.APPLBL, BORLBL=OK.BORLBL, CALLBL=OK.CALLBL, CARLBL=OK.CARLBL, COFLBL=OK.COFLBL, COLLBL=OK.COLLBL, CSSLBL=OK.CSSLBL, DIVLBL=OK.DIVLBL, ENLLBL=OK.ENLLBL, FNOLBL=OK.FNOLBL, FONLBL=OK.FONLBL, FORLBL=OK.FORLBL, FTALBL=OK.FTALBL, FTILBL=OK.FTILBL, HTMLLBL=OK.HTMLLBL, MAXLBL=OK.MAXLBL, MODLBL=OK.MODLBL, ORDLBL=OK.ORDLBL, POXLBL=OK.POXLBL, POYLBL=OK.POYLBL, TABLBL=OK.TABLBL, TAXLBL=OK.TAXLBL, TAYLBL=OK.TAYLBL, TIPLBL=OK.TIPLBL, TXTLBL=OK.TXTLBL, UFMLBL=OK.UFMLBL, VISLBL=OK.VISLBL FROM CONFIG.DBO.LBL OK INNER JOIN CONFIGCLI.DBO.LBL D ON D.FRMLBL = OK.FRMLBL AND D.NOMLBL = OK.NOMLBL WHERE (OK.UFMLBL <> D.UFMLBL OR OK.UFMLBL = FORMAT(getdate(), 'yyyyMMdd'))", Config_ConnSql, False, True)

                Datos.Sql("DELETE D FROM CONFIGCLI.DBO.LIS D LEFT OUTER JOIN CONFIG.DBO.LIS OK ON D.FRMLIS = OK.FRMLIS AND D.NOMLIS = OK.NOMLIS WHERE OK.FRMLIS IS NULL", Config_ConnSql, False, True)
                Datos.Sql("INSERT INTO CONFIGCLI.DBO.LIS SELECT OK.* FROM CONFIG..LIS OK INNER JOIN CONFIG..FRM ON OK.FRMLIS = FRM.NOMFRM LEFT OUTER JOIN CONFIGCLI.DBO.LIS D ON D.FRMLIS = OK.FRMLIS AND D.NOMLIS = OK.NOMLIS WHERE D.FRMLIS IS NULL AND FRM.ESTFRM <> 'X'", Config_ConnSql, False, True)
                Datos.Sql("UPDATE CONFIGCLI.DBO.LIS SET AACLIS=OK.AACLIS, AAGLIS=OK.AAGLIS, AANLIS=OK.AANLIS, ACCLIS=OK.ACCLIS, ACMLIS=OK.ACMLIS, ADOLIS=OK.ADOLIS, ALIASLIS=OK.ALIASLIS, BDALIS=OK.BDALIS, BORLIS=OK.BORLIS, CARLIS=OK.CARLIS, CFTLIS=OK.CFTLIS, CLTLIS=OK.CLTLIS, COFLIS=OK.COFLIS, COLLIS=OK.COLLIS, CONLIS=OK.CONLIS, CORLIS=OK.CORLIS, CSFLIS=OK.CSFLIS, CSLLIS=OK.CSLLIS, FICLIS=OK.FICLIS, FNOLIS=OK.FNOLIS, FOALIS=OK.FOALIS, FSELIS=OK.FSELIS, FTALIS=OK.FTALIS, FTILIS=OK.FTILIS, HTMLLIS=OK.HTMLLIS, INSLIS=OK.INSLIS, NSELIS=OK.NSELIS, ORDLIS=OK.ORDLIS, ORTLIS=OK.ORTLIS, PA1LIS=OK.PA1LIS, PA2LIS=OK.PA2LIS, POXLIS=OK.POXLIS, POYLIS=OK.POYLIS, SELLIS=OK.SELLIS, TABLIS=OK.TABLIS, TAXLIS=OK.TAXLIS, TAYLIS=OK.TAYLIS, TSECABLIS=OK.TSECABLIS, TSELIS=OK.TSELIS, UFMLIS=OK.UFMLIS, ULTLIS=OK.ULTLIS FROM CONFIG.DBO.LIS OK INNER JOIN CONFIGCLI.DBO.LIS D ON D.FRMLIS = OK.FRMLIS AND D.NOMLIS = OK.NOMLIS WHERE (OK.UFMLIS <> D.UFMLIS OR OK.UFMLIS = FORMAT(getdate(), 'yyyyMMdd'))", Config_ConnSql, False, True)

                Datos.Sql("DELETE D FROM CONFIGCLI.DBO.TXT D LEFT OUTER JOIN CONFIG.DBO.TXT OK ON D.FRMTXT = OK.FRMTXT AND D.NOMTXT = OK.NOMTXT WHERE OK.FRMTXT IS NULL", Config_ConnSql, False, True)
                Datos.Sql("INSERT INTO CONFIGCLI.DBO.TXT SELECT OK.* FROM CONFIG..TXT OK INNER JOIN CONFIG..FRM ON OK.FRMTXT = FRM.NOMFRM LEFT OUTER JOIN CONFIGCLI.DBO.TXT D ON D.FRMTXT = OK.FRMTXT AND D.NOMTXT = OK.NOMTXT WHERE D.FRMTXT IS NULL AND FRM.ESTFRM <> 'X'", Config_ConnSql, False, True)
                Datos.Sql("UPDATE CONFIGCLI.DBO.TXT SET ACATXT=OK.ACATXT, ACDTXT=OK.ACDTXT, ACETXT=OK.ACETXT, ACMTXT=OK.ACMTXT, ACTTXT=OK.ACTTXT, ANTTXT=OK.ANTTXT, APPTXT=OK.APPTXT, BORTXT=OK.BORTXT, BUSTXT=OK.BUSTXT, CALTXT=OK.CALTXT, CARTXT=OK.CARTXT, CFDTXT=OK.CFDTXT, CLDTXT=OK.CLDTXT, CLETXT=OK.CLETXT, COFTXT=OK.COFTXT, COLTXT=OK.COLTXT, CONTXT=OK.CONTXT, CSSTXT=OK.CSSTXT, DEFTXT=OK.DEFTXT, DIVTXT=OK.DIVTXT, EN1TXT=OK.EN1TXT, EN2TXT=OK.EN2TXT, EN3TXT=OK.EN3TXT, EN4TXT=OK.EN4TXT, FNOTXT=OK.FNOTXT, FORTXT=OK.FORTXT, FTATXT=OK.FTATXT, FTITXT=OK.FTITXT, HTMLTXT=OK.HTMLTXT, LISTXT=OK.LISTXT, MAVTXT=OK.MAVTXT, MAXTXT=OK.MAXTXT, MIVTXT=OK.MIVTXT, OBLTXT=OK.OBLTXT, OPTTXT=OK.OPTTXT, ORDTXT=OK.ORDTXT, ORTTXT=OK.ORTTXT, POXTXT=OK.POXTXT, POYTXT=OK.POYTXT, REPTXT=OK.REPTXT, SIGTXT=OK.SIGTXT, TABTXT=OK.TABTXT, TAXTXT=OK.TAXTXT, TAYTXT=OK.TAYTXT, TIPTXT=OK.TIPTXT, TXTTXT=OK.TXTTXT, UFMTXT=OK.UFMTXT, VISTXT=OK.VISTXT, WI1TXT=OK.WI1TXT, WI2TXT=OK.WI2TXT FROM CONFIG.DBO.TXT OK INNER JOIN CONFIGCLI.DBO.TXT D ON D.FRMTXT = OK.FRMTXT AND D.NOMTXT = OK.NOMTXT WHERE (OK.UFMTXT <> D.UFMTXT OR OK.UFMTXT = FORMAT(getdate(), 'yyyyMMdd'))", Config_ConnSql, False, True)

                Datos.Sql("DELETE D FROM CONFIGCLI.DBO.CUA D LEFT OUTER JOIN CONFIG.DBO.CUA OK ON D.FRMCUA = OK.FRMCUA AND D.NOMCUA = OK.NOMCUA WHERE OK.FRMCUA IS NULL", Config_ConnSql, False, True)
                Datos.Sql("INSERT INTO CONFIGCLI.DBO.CUA SELECT OK.* FROM CONFIG..CUA OK INNER JOIN CONFIG..FRM ON OK.FRMCUA = FRM.NOMFRM LEFT OUTER JOIN CONFIGCLI.DBO.CUA D ON D.FRMCUA = OK.FRMCUA AND D.NOMCUA = OK.NOMCUA WHERE D.FRMCUA IS NULL AND FRM.ESTFRM <> 'X'", Config_ConnSql, False, True)
                Datos.Sql("UPDATE CONFIGCLI.DBO.CUA SET ACTCUA=OK.ACTCUA, CARCUA=OK.CARCUA, FNOCUA=OK.FNOCUA, FTACUA=OK.FTACUA, FTICUA=OK.FTICUA, O01CUA=OK.O01CUA, O02CUA=OK.O02CUA, O03CUA=OK.O03CUA, O04CUA=OK.O04CUA, O05CUA=OK.O05CUA, O06CUA=OK.O06CUA, O07CUA=OK.O07CUA, O08CUA=OK.O08CUA, O09CUA=OK.O09CUA, O10CUA=OK.O10CUA, POXCUA=OK.POXCUA, POYCUA=OK.POYCUA, TABCUA=OK.TABCUA, TAXCUA=OK.TAXCUA, TAYCUA=OK.TAYCUA, TXTCUA=OK.TXTCUA, UFMCUA=OK.UFMCUA, VISCUA=OK.VISCUA FROM CONFIG.DBO.CUA OK INNER JOIN CONFIGCLI.DBO.CUA D ON D.FRMCUA = OK.FRMCUA AND D.NOMCUA = OK.NOMCUA WHERE (OK.UFMCUA <> D.UFMCUA OR OK.UFMCUA = FORMAT(getdate(), 'yyyyMMdd'))", Config_ConnSql, False, True)

                ' GRA rows are keyed by form plus LINGRA rather than by a name column, in all
                ' three statements.
                Datos.Sql("DELETE D FROM CONFIGCLI.DBO.GRA D LEFT OUTER JOIN CONFIG.DBO.GRA OK ON D.FRMGRA = OK.FRMGRA AND D.LINGRA = OK.LINGRA WHERE OK.FRMGRA IS NULL", Config_ConnSql, False, True)
                Datos.Sql("INSERT INTO CONFIGCLI.DBO.GRA SELECT OK.* FROM CONFIG..GRA OK INNER JOIN CONFIG..FRM ON OK.FRMGRA = FRM.NOMFRM LEFT OUTER JOIN CONFIGCLI.DBO.GRA D ON D.FRMGRA = OK.FRMGRA AND D.LINGRA = OK.LINGRA WHERE D.FRMGRA IS NULL AND FRM.ESTFRM <> 'X'", Config_ConnSql, False, True)
                Datos.Sql("UPDATE CONFIGCLI.DBO.GRA SET ANCGRA=OK.ANCGRA, CARGRA=OK.CARGRA, COLGRA=OK.COLGRA, CORGRA=OK.CORGRA, GRAGRA=OK.GRAGRA, IMAGRA=OK.IMAGRA, OBSGRA=OK.OBSGRA, TABGRA=OK.TABGRA, UFMGRA=OK.UFMGRA FROM CONFIG.DBO.GRA OK INNER JOIN CONFIGCLI.DBO.GRA D ON D.FRMGRA = OK.FRMGRA AND D.LINGRA = OK.LINGRA WHERE (OK.UFMGRA <> D.UFMGRA OR OK.UFMGRA = FORMAT(getdate(), 'yyyyMMdd'))", Config_ConnSql, False, True)

                'EL NO TOTAL YA NO PRESERVA PRG NI DIV
                Datos.Sql("DELETE FROM CONFIGCLI.DBO.PRG", Config_ConnSql, False, True)
                ' Both PRG and DIV are emptied outright, and nothing in this method refills them
                ' from CONFIG, so after options 1 to 3 they are left empty in CONFIGCLI.
                Datos.Sql("DELETE FROM CONFIGCLI.DBO.DIV", Config_ConnSql, False, True)

            End If


            ' Option 2 jumps past the file copies, archiving and FTP uploads. At SUBE_EXE the
            ' executable upload also requires 1 or 3, so option 2 ends after the table copy with
            ' only the closing message.
            If ArjCOPY = "2" Then GoTo SUBE_EXE

            ' Option 1 still continues after this notice: outside development it copies CONFIG.MDB
            ' from a fixed share, then archives and uploads it.
            If ArjCOPY = "1" Then
                MsgBox("Desde esta versión no se puede generar CONFIG.MDB")
            End If
            'copia el .mdb a ftp
            If Not (Glo_Desarrollo) Then
                ' Outside development, the database and the batch file are staged only for option
                ' 1. In development, the three copies below run whatever the answer was, and
                ' FileCopy overwrites the staged files.
                If ArjCOPY = "1" Then
                    FileCopy("\\SERVIDORXP\CONFIGMDB\CONFIG.MDB", "\\SERVIDORHP2022\COMPARTIDO\ZACT7\CONFIG.MDB")
                    FileCopy("\\SERVIDORHP2022\COMPARTIDO\ZACT7\SERVACT7.BAT", AppDrive & "\FTPSOFYS\SERVACT7.BAT")
                End If
            Else
                FileCopy("C:\WSOFYS-7\CONFIG.MDB", AppDrive & "\ZACT7\CONFIG.MDB")
                FileCopy("C:\WSOFYS-7\CONFIG.MDB", AppDrive & "\FTPSOFYS\CONFIG.MDB")
                FileCopy(AppDrive & "\ZACT7\SERVACT7.BAT", AppDrive & "\FTPSOFYS\SERVACT7.BAT")
            End If
        End If

        ' Resume Next lets MkDir fail when the folder exists and Kill fail when an archive is
        ' absent. Removing old archives matters because the waits below treat the mere existence
        ' of an archive as the sign that the archiver has finished.
        On Error Resume Next
        MkDir(AppDrive & "\FTPSOFYS")
        Kill(AppDrive & "\FTPSOFYS\ZENVAVIK.ARJ")
        Kill(AppDrive & "\FTPSOFYS\CONFIG.ARJ")
        Kill(AppDrive & "\FTPSOFYS\S7-RPT.ARJ")
        Kill(AppDrive & "\FTPSOFYS\A7-RPT.ARJ")
        Kill(AppDrive & "\FTPSOFYS\A6-RPT.ARJ")
        Kill(AppDrive & "\FTPSOFYS\10-RDL.ARJ")
        On Error GoTo 0

        If Not (Listados) Then
            If Not (Glo_Desarrollo) Then
                ' Shell with Wait False returns as soon as the archiver starts, so the archive may
                ' not exist yet when this line ends; the loops below wait for it. Outside
                ' development only the executable archive is built, and only for option 1.
                If ArjCOPY = "1" Then Shell(AppDrive & "\WSOFYS-7\ARJ A " & AppDrive & "\FTPSOFYS\ZENVAVIK.ARJ \\SERVIDORHP2022\COMPARTIDO\ZACT7\zenvavik.EXE", AppWinStyle.MaximizedFocus, False)
            Else
                ' In development, both archives are built from the local database copy and the
                ' release build, whatever option was chosen; only option 1 uploads them
                ' afterwards.
                Shell(AppDrive & "\WSOFYS-7\ARJ A " & AppDrive & "\FTPSOFYS\CONFIG.ARJ C:\FTPSOFYS\CONFIG.MDB", AppWinStyle.MaximizedFocus, False)
                Shell(AppDrive & "\WSOFYS-7\ARJ A " & AppDrive & "\FTPSOFYS\ZENVAVIK.ARJ C:\PUNTONET\00_FORM11\BIN\RELEASE\ZENVAVIK.EXE", AppWinStyle.MaximizedFocus, False)
            End If

            If ArjCOPY = "1" Then
                ' Polling continues until the archive file appears, and the nested counting loops
                ' act as a delay between checks. AndAlso makes this first wait apply only in
                ' development, where CONFIG.ARJ is built. Outside development no CONFIG.ARJ is
                ' produced, so waiting for it would never end.
                While Glo_Desarrollo AndAlso Not (Existe_fic(AppDrive & "\FTPSOFYS\CONFIG.ARJ", False))
                    Dim contador1 As Integer
                    Dim contador2 As Integer
                    For contador1 = 1 To 100000
                        For contador2 = 1 To 10000
                        Next contador2
                    Next contador1
                End While
                ' The executable archive is awaited in both modes for option 1, with the same
                ' existence test and delay.
                While Not (Existe_fic(AppDrive & "\FTPSOFYS\ZENVAVIK.ARJ", False))
                    Dim contador1 As Integer
                    Dim contador2 As Integer
                    For contador1 = 1 To 100000
                        For contador2 = 1 To 10000
                        Next contador2
                    Next contador1
                End While
            End If
        End If

        'Abre conexión con braletro
        If Not (Abre_Internet(True)) Then Exit Sub
        ' Connects with the main account. The result flag is not examined, but a failed connection
        ' leaves bActiveSession False, and each Put_Fic then returns with FtpError set and uploads
        ' nothing.
        ConectaFtp("ftp.braletro.example", "jalmera@braletro.example", "<FTP_PASSWORD>", ok, True)
        Application.DoEvents()

        If Listados Then
            ' The two patterns typed earlier are applied to the two report subfolders of the
            ' shared folder, one pattern per folder. The connection is then closed, and control
            ' falls through to SUBE_EXE without uploading the executable.
            Subir_Ficheros_ConfigCLI(Compartido, "BRALETRO-S7", ArjS7, "", IdPanta)
            Subir_Ficheros_ConfigCLI(Compartido, "BRALETRO-10", ArjRDL, "", IdPanta)
            Desconecta()
        Else

            If ArjCOPY = "1" Then
                ' Do...Loop While uploads at least once and repeats only while FtpError is set and
                ' the user answers Yes. AndAlso skips the question after a successful upload, and
                ' the default button is No.
                Do
                    Put_Fic(AppDrive & "\FTPSOFYS\CONFIG.ARJ", "CONFIG.ARJ", "ftp.braletro.example", "/wsofys-7", FtpError, True, True)
                Loop While FtpError AndAlso MsgBox("¿Deseas reintentar?", vbYesNo + vbDefaultButton2) = vbYes
            End If
            Application.DoEvents()

            If ArjCOPY = "1" Then
                Do
                    Put_Fic(AppDrive & "\FTPSOFYS\ZENVAVIK.ARJ", "ZENVAVIK.ARJ", "ftp.braletro.example", "/wsofys-7", FtpError, True, True)
                Loop While FtpError AndAlso MsgBox("¿Deseas reintentar?", vbYesNo + vbDefaultButton2) = vbYes
                Application.DoEvents()
                ' The batch file is sent once with no retry. Its FtpError result is overwritten by
                ' later calls and not checked.
                Put_Fic(AppDrive & "\FTPSOFYS\SERVACT7.BAT", "SERVACT7.BAT", "ftp.braletro.example", "/varios", FtpError, True, True)
            End If

            ' The first account's connection is closed here. Desconecta leaves hOpen open, which
            ' is why ConectaFtp below can reconnect with the second account without another
            ' Abre_Internet.
            Desconecta()

            ' Option 1 also places both archives in the web folder under the second account. The
            ' Desconecta after this block closes that connection.
            If ArjCOPY = "1" Then
                ConectaFtp("ftp.braletro.example", "braletro", "<FTP_WEB_PASSWORD>", ok, True)
                Application.DoEvents()
                Put_Fic(AppDrive & "\FTPSOFYS\ZENVAVIK.ARJ", "ZENVAVIK.ARJ", "ftp.braletro.example", "/public_html/wsofys-7", FtpError, True, True)
                Application.DoEvents()
                Put_Fic(AppDrive & "\FTPSOFYS\CONFIG.ARJ", "CONFIG.ARJ", "ftp.braletro.example", "/public_html/wsofys-7", FtpError, True, True)
            End If

            Application.DoEvents()
            Desconecta()

        End If

        Application.DoEvents()

SUBE_EXE:

        ' Reached by the normal flow, by the Listados path (where ArjCOPY is empty, so nothing is
        ' sent) and by the option 2 jump. For options 1 and 3, the executable is uploaded from the
        ' ZACT7 subfolder of the shared folder.
        If ArjCOPY = "1" Or ArjCOPY = "3" Then Subir_Ficheros_ConfigCLI(Compartido, "ZACT7", "ZENVAVIK.EXE", "", IdPanta)
        Cursor.Current = Cursors.Arrow
        MsgBox("Comunicación finalizada")

    End Sub

    ''' <summary>
    ''' Sends one local file to Dir_Destino on any server with the given account, and creates the
    ''' folder when changing into it fails. The remote name is Nombre_Fichero of the local path.
    ''' FtpError comes back from Put_Fic. When Abre_Internet fails, nothing is sent and FtpError
    ''' keeps the value the caller passed in.
    ''' </summary>
    Sub Envia_1_Fichero_ftp(ByVal Fichero As String, ByVal Web As String, ByVal Usuario As String, ByVal Password As String, ByVal Dir_Destino As String, ByRef FtpError As Boolean)
        Dim ok As Boolean

        If Abre_Internet(True) Then
            ConectaFtp(Web, Usuario, Password, ok, True)
            ' After FtpCreateDirectory, Put_Fic changes into the same folder through rcd. If the
            ' folder could not be created either, that change fails and Put_Fic returns with
            ' FtpError set, without uploading.
            If Not FtpSetCurrentDirectory(hConnection, Dir_Destino) Then FtpCreateDirectory(hConnection, Dir_Destino) 'La carpeta de un documento nuevo aún no existe
            Put_Fic(Fichero, Nombre_Fichero(Fichero), Web, Dir_Destino, FtpError, True, True)
            Desconecta()
        End If

    End Sub

    ''' <summary>
    ''' Fetches one file into the local path Fichero and takes the remote name from Nombre_Fichero
    ''' of that path, which Get_Fic lowercases by default. The error flag is discarded, so a failure
    ''' shows up only through Get_Fic's own message.
    ''' </summary>
    Sub Recibe_1_Fichero_ftp(ByVal Fichero As String, ByVal Web As String, ByVal Usuario As String, ByVal Password As String, ByVal Dir_Destino As String)
        Dim ok As Boolean
        Dim Ferror As Boolean
        If Abre_Internet(True) Then
            ConectaFtp(Web, Usuario, Password, ok, True)
            Get_Fic(Nombre_Fichero(Fichero), Fichero, Web, Dir_Destino, Ferror, True)
            Desconecta()
        End If
    End Sub

    ''' <summary>
    ''' Sends only the executable built in the release folder. It stages a copy in a scratch folder,
    ''' archives it, uploads the archive to the web folder with the second account, and then passes
    ''' the release folder to Subir_Ficheros_ConfigCLI. Resume Next covers the deletes, the copy and
    ''' the archiver start, so a missing file there does not stop the upload attempt.
    ''' </summary>
    Sub Envia_Abe_Braletro(IdPanta As Short)
        Dim ConexionAbierta As Boolean
        Dim FtpError As Boolean
        'Abre conexión ftp

        FtpError = False


        On Error Resume Next
        Kill("C:\0\ZENVAVIK.ARJ")
        Kill("C:\0\ZENVAVIK.EXE")
        FileCopy("C:\PUNTONET\00_FORM11\BIN\RELEASE\ZENVAVIK.EXE", "C:\0\ZENVAVIK.EXE")
        ' Wait True blocks until the archiver exits, so the archive is complete before Put_Fic
        ' reads it. This is why no polling loop is needed here.
        Shell(AppDrive & "\WSOFYS-7\ARJ A C:\0\ZENVAVIK.ARJ C:\0\ZENVAVIK.EXE", AppWinStyle.MaximizedFocus, True)
        On Error GoTo 0
        ' Uses the second account, the same one that Envia_Braletro uses for the web folder. The
        ' connection result lands in ConexionAbierta and is not tested.
        ConectaFtp("ftp.braletro.example", "braletro", "<FTP_WEB_PASSWORD>", ConexionAbierta, True)
        Put_Fic("C:\0\ZENVAVIK.ARJ", "ZENVAVIK.ARJ", "ftp.braletro.example", "/public_html/wsofys-7", FtpError, True, True)
        Desconecta()
        Subir_Ficheros_ConfigCLI("C:\PUNTONET\00_FORM11\BIN\RELEASE", "", "ZENVAVIK.EXE", "", IdPanta)
        Cursor.Current = Cursors.Arrow
        MsgBox("***** Comunicación finalizada *****")

    End Sub

    ''' <summary>
    ''' Archives the files of the current company folder that match Patron into
    ''' &lt;Glo_EmpDir&gt;.ARJ and uploads that archive to /datos with the main account.
    ''' Arj_Compatible must accept Glo_Path first. The FTP connection is opened before the archive
    ''' is built, and the local archive from any earlier run is removed first.
    ''' </summary>
    Sub Envia_Datos7(ByVal Patron As String)
        Dim FtpError As Boolean
        Dim ok As Boolean
        If Not Arj_Compatible(Glo_Path) Then Exit Sub
        FtpError = False
        If Not (Abre_Internet(True)) Then Exit Sub
        ConectaFtp("ftp.braletro.example", "jalmera@braletro.example", "<FTP_PASSWORD>", ok, True)
        On Error Resume Next
        Kill(AppDrive & "\WSOFYS-7\" & Glo_EmpDir & ".ARJ")
        On Error GoTo 0
        ' An empty Patron, as judged by Nada, becomes *.*, so every file is archived. The pattern
        ' is appended directly to Glo_Path, so Glo_Path must end with a path separator.
        If Nada(Patron, False) Then Patron = "*.*"
        Shell(AppDrive & "\WSOFYS-7\ARJ A " & AppDrive & "\WSOFYS-7\" & Glo_EmpDir & " " & Glo_Path & Patron, AppWinStyle.MaximizedFocus, False)
        ' The archiver runs asynchronously. Each OK on this message checks again, and the loop
        ' ends only when the archive appears, so the user has to wait for the archiver before
        ' pressing OK.
        While Not (Existe_fic(AppDrive & "\WSOFYS-7\" & Glo_EmpDir & ".ARJ", False))
            MsgBox("El fichero " & AppDrive & "\WSOFYS-7\" & Glo_EmpDir & ".ARJ no existe. Pulse Aceptar para reintentar")
        End While
        Cursor.Current = Cursors.WaitCursor
        ' The remote name is the company folder name plus .ARJ, so every company uses a single
        ' archive name in /datos.
        Put_Fic(AppDrive & "\WSOFYS-7\" & Glo_EmpDir & ".ARJ", Glo_EmpDir & ".ARJ", "ftp.braletro.example", "/datos", FtpError, True, True)
        Cursor.Current = Cursors.Arrow
        Desconecta()
        MsgBox("Comunicación finalizada")
    End Sub

    ''' <summary>
    ''' Receiving side of Envia_Datos7. It downloads &lt;Glo_EmpDir&gt;.ARJ from /datos into the
    ''' local folder and extracts it into Glo_PathSin. In development it also offers to delete
    ''' entries in /datos one by one.
    ''' </summary>
    Sub Recibe_Datos7()
        Dim ok As Boolean
        Dim Ferror As Boolean
        If Not Arj_Compatible(Glo_Path) Then Exit Sub
        Ferror = False
        If Not (Abre_Internet(True)) Then Exit Sub
        ConectaFtp("ftp.braletro.example", "jalmera@braletro.example", "<FTP_PASSWORD>", ok, True)
        On Error Resume Next
        Kill(AppDrive & "\WSOFYS-7\" & Glo_EmpDir & ".ARJ")
        On Error GoTo 0
        Cursor.Current = Cursors.WaitCursor
        ' The local file's existence, not Ferror, decides the outcome. If the file is found, the
        ' loop ends. If it is missing, the user is asked whether to retry, and No jumps to
        ' BORRA_WEB and skips the extraction. Deleting the old local archive beforehand keeps a
        ' previous download from counting as success.
        Do
            Get_Fic(Glo_EmpDir & ".ARJ", AppDrive & "\WSOFYS-7\" & Glo_EmpDir & ".ARJ", "ftp.braletro.example", "/datos", Ferror, True)
            Cursor.Current = Cursors.Arrow
            If Not (Existe_fic(AppDrive & "\WSOFYS-7\" & Glo_EmpDir & ".ARJ", True)) Then
                If MsgBox("¿Deseas reintentar?", vbDefaultButton2 + vbYesNo) = vbYes Then
                Else
                    GoTo BORRA_WEB
                End If
            Else
                Exit Do
            End If
        Loop
        ' When Siempre_Abierta is set, the shared connection is closed with Conexion_Cierra before
        ' extraction. It is reopened only after the user confirms the message below.
        If Siempre_Abierta Then Conexion_Cierra(False)
        ' Extraction runs asynchronously, so the following message acts as the pause: the user
        ' presses Enter once the archiver window has finished.
        Shell(AppDrive & "\WSOFYS-7\ARJ E " & AppDrive & "\WSOFYS-7\" & Glo_EmpDir & "  " & Glo_PathSin, AppWinStyle.MaximizedFocus, False)
        MsgBox("Pulsa intro cuando haya acabado la descompresión del archivo. " & vbCr & "NOTA: El parámetro TIE debe ser igual en la empresa que envió los datos y en la empresa que recibe." & vbCr & " Si no es igual, puede renombrar ahora los " & Glo_EmpDir & ".TRA")
        If Siempre_Abierta Then Conexion_Abre(False)
BORRA_WEB:
        ' Reached after extraction or from the retry prompt. ftp_dir finds the session already
        ' open, reuses it, and disconnects because Desconectar is True. ftp_borra reconnects with
        ' the main account whenever no session is active, and the Desconecta below closes any
        ' connection that remains.
        If Glo_Desarrollo Or Glo_DesarrolloBraletro Then
            If MsgBox("¿Deseas borrar los datos de las empresas de la web?", vbDefaultButton2 + vbYesNo) = vbYes Then
                Dim Carpetas As Collection
                Dim Carpeta As String
                Dim FtpError As Boolean
                Carpetas = New Collection
                Carpetas = ftp_dir(False, "/datos", "ftp.braletro.example", True, FtpError, True)
                If Not Carpetas Is Nothing Then
                    For Each Carpeta In Carpetas
                        If MsgBox("¿Deseas borrar los datos de " & Carpeta & " de la web?", vbDefaultButton2 + vbYesNo) = vbYes Then
                            ftp_borra("datos", Carpeta, "ftp.braletro.example")
                        End If
                    Next
                End If
            End If
        End If
        Desconecta()
        MsgBox("Comunicación finalizada")
    End Sub

    Sub Recibe_Braletro(ByVal Todo As Boolean, IdPanta As Short)
        Dim Cte As String
        Dim rs2 As DataSet
        Dim rw As DataRow
        Dim Fech_hoy As String
        Dim NPT As Short
        Dim Cget As Collection
        Dim Ficheros() As String
        Dim NumDir As Short
        Dim Ultimo As Short
        Dim WDir As String
        Dim WDirRem As String
        Dim WMsg As String
        Dim FtpError As Boolean
        Dim ok As Boolean
        Dim Ferror As Boolean
        Dim ConsultaRemotaConfig As String
        Cget = New Collection
        rs2 = Nothing
        WDir = ""
        ' Connection string for direct queries to the remote CONFIGCLI. The per-row refresh below
        ' reads each changed row through it and writes the row with Config_ConnSql.
        ConsultaRemotaConfig = "Data Source=sofysvirtual2.example;Initial Catalog=CONFIGCLI;User ID=userconfigcli;Password=<CONFIGCLI_PASSWORD>;persist security info=True;packet size=4096;Connect Timeout=300;APP=Jalmera_ADMIN;WSID=CONFIGCLISTD|CONFIGCLI"

        ' A parameter value of N blocks the download before anything is created or connected.
        If Par("BRALETRO-ACT") = "N" Then
            MsgBox("No se puede descargar la actualización. Póngase en contacto con el servicio técnico de Braletro Informática")
            Exit Sub
        End If

        ' Fech_hoy feeds the snapshot folder name (yymmdd), the today test in the stamp
        ' comparisons (yyyymmdd), the usage report and ULTDESC.TXT.
        Fech_hoy = Dato_Especial("!HOY", "", "", True, "", "", "", "", 0)
        ok = False

        'Abre a nivel de proceso
        bActiveSession = False
        ' Same reset as in Envia_Braletro, so Abre_Internet below opens a new session and every
        ' transfer is binary.
        hOpen = 0
        hConnection = 0
        dwType = 2

        ' Every extraction below runs the ARJ archiver from this path, so the method stops here
        ' when the archiver is missing.
        If Not (Existe_fic(AppDrive & "\WSOFYS-7\ARJ.EXE", False)) Then
            MsgBox("AVISO: No existe el programa " & AppDrive & "\WSOFYS-7\ARJ" & vbCrLf &
                   "ARJ.EXE es necesario para poder realizar la descarga" & vbCrLf & vbCrLf &
                   "   Proceso finalizado", MsgBoxStyle.Critical)
            Exit Sub
        End If

        'Nombre DIR
        WDirRem = Glo_PathSinEmp & "ZACT7." & formato(Fech_hoy, "yymmdd", 0)

        'Crea el dir
        If Not (Existe_dir(WDirRem, False)) Then
            ' Once per day a ZACT7.<yymmdd> folder is created and filled from ZACT7 with the batch
            ' file, the executables and, when not on SQL Server, the databases, before new
            ' downloads overwrite ZACT7. XCOPY runs asynchronously; /S includes subfolders and /Y
            ' overwrites without asking. On later runs that day the folder already exists, so
            ' nothing is copied.
            MkDir(WDirRem)
            MkDir(WDirRem & "\wsofys-7")
            Shell("XCOPY " & Glo_PathSinEmp & "ZACT7\servact7.bat " & WDirRem & " /SY", AppWinStyle.MinimizedFocus, False)
            If Not (SqlServer) Then Shell("XCOPY " & Glo_PathSinEmp & "ZACT7\wsofys-7\*.mdb " & WDirRem & "\wsofys-7 /SY", AppWinStyle.MinimizedFocus, False)
            If Not (Existe_dir(WDirRem & "\wsofys-7", False)) Then MkDir(WDirRem & "\wsofys-7")
            Shell("XCOPY " & Glo_PathSinEmp & "ZACT7\wsofys-7\*.exe " & WDirRem & "\wsofys-7 /SY", AppWinStyle.MinimizedFocus, False)
        End If

        ' From here on WDirRem names ZACT7.ANT and keeps that value to the end, where the closing
        ' branch copies the installed files into it.
        WDirRem = Glo_PathSinEmp & "ZACT7.ANT"

        'crea el dir ant
        If Not (Existe_dir(WDirRem, False)) Then
            ' ZACT7.ANT is created and filled here only the first time; after that, this block
            ' leaves it untouched.
            MkDir(WDirRem)
            MkDir(WDirRem & "\wsofys-7")
            Shell("XCOPY " & Glo_PathSinEmp & "ZACT7\servact7.bat " & WDirRem & " /SY", AppWinStyle.MinimizedFocus, False)
            If Not SqlServer Then Shell("XCOPY " & Glo_PathSinEmp & "ZACT7\wsofys-7\*.mdb " & WDirRem & "\wsofys-7 /SY", AppWinStyle.MinimizedFocus, False)
            Shell("XCOPY " & Glo_PathSinEmp & "ZACT7\wsofys-7\*.exe " & WDirRem & "\wsofys-7 /SY", AppWinStyle.MinimizedFocus, False)
        End If

        On Error Resume Next
        ' Directorios lists the ZACT7* folders, and the code reads them from index 1 to UBound.
        ' Resume Next stays in force until the two Kill lines below, so missing subfolders or
        ' files during pruning, and MkDir on folders that already exist, are ignored.
        Ficheros = Directorios(Glo_PathSinEmp & "ZACT7*", Glo_PathSinEmp)
        'Borra si habia más de 6 ant
        If UBound(Ficheros) > 7 Then
            NumDir = 0
            For Ultimo = 1 To UBound(Ficheros)
                If Ficheros(Ultimo) <> Glo_PathSinEmp & "ZACT7" Then
                    NumDir = NumDir + 1
                    ' Each known subfolder is emptied and removed before the folder itself,
                    ' because RmDir removes only empty folders.
                    Kill(Ficheros(Ultimo) & "\wsofys-7\*.*")
                    RmDir(Ficheros(Ultimo) & "\wsofys-7")
                    Kill(Ficheros(Ultimo) & "\braletro-s7\*.*")
                    RmDir(Ficheros(Ultimo) & "\braletro-s7")
                    Kill(Ficheros(Ultimo) & "\braletro-10\*.*")
                    RmDir(Ficheros(Ultimo) & "\braletro-10")
                    Kill(Ficheros(Ultimo) & "\ayuda-7\*.*")
                    RmDir(Ficheros(Ultimo) & "\ayuda-7")
                    Kill(Ficheros(Ultimo) & "\*.*")
                    RmDir(Ficheros(Ultimo))
                    If UBound(Ficheros) - NumDir <= 6 Then Exit For
                End If
            Next
        End If

        'Loguea
        WMsg = "Tiene archivadas las siguientes actualizaciones: " & vbCrLf
        'Carpetas
        For Ultimo = 1 To UBound(Ficheros)
            ' WMsg is built from the same Ficheros array that was read before pruning, skipping
            ' ZACT7 itself. It appears in the closing message of the non-Config_Sql branch.
            If Ficheros(Ultimo) <> Glo_PathSinEmp & "ZACT7" Then
                WMsg = WMsg & LCase(Ficheros(Ultimo)) & "  "
            End If
        Next

        ' Creates ZACT7 and its program subfolder if they are absent, and removes archives from an
        ' earlier download before new ones are fetched.
        MkDir(Glo_PathSinEmp & "ZACT7")
        'crea el ZACT7\WSOFYS-7
        MkDir(Glo_PathSinEmp & "zact7\wsofys-7")
        Kill(Glo_PathSinEmp & "zact7\wsofys-7\zenvavik.arj")
        Kill(Glo_PathSinEmp & "zact7\wsofys-7\config.arj")
        On Error GoTo 0

        'Comprueba permiso escritura
        If Solo_Lectura(Glo_PathSinEmp & "zact7", True) Or Solo_Lectura(Glo_PathSinEmp & "zact7\wzenvavik", True) Then
            MsgBox("No se pudo descargar la actualización")
            Exit Sub
        End If

        Cursor.Current = Cursors.WaitCursor

        ' When Config_ConnSql already points at the remote configuration server, whose name
        ' appears in the connection string, the table copy is skipped and control jumps straight
        ' to the downloads. Otherwise the copy runs only on SQL Server.
        If InStr(UCase(Config_ConnSql), "SOFYSVIRTUAL") > 0 Then
            GoTo DESCARGA
        ElseIf SqlServer Then
            ' HER-SAL is disabled while tables are copied and re-enabled on every exit from this
            ' branch and at its end. Branches that skip the copy never touch it.
            Forms(IdPanta).Panta.Boton("HER-SAL").Enabled = False
            ' Only the sa login registers the linked server and its login mapping, and only when
            ' SYSSERVERS lacks them. Other logins depend on the linked server already existing,
            ' which the next query checks.
            If Glo_SqlUser = "sa" Then
                rs2 = Datos.Sel("SELECT SRVNAME FROM MASTER..SYSSERVERS WHERE SRVNAME LIKE '%sofysvirtual2.example%'", "", "", False, False, "", "", False)
                If (rs2.Tables(0).Rows.Count = 0) Then
                    Datos.Sql("EXEC sp_addlinkedserver 'sofysvirtual2.example', 'SQL Server'", "", False, True)
                    Datos.Sql("EXEC sp_addlinkedsrvlogin 'sofysvirtual2.example', false, NULL, 'userconfigcli', '<CONFIGCLI_PASSWORD>'", "", False, True)
                End If
            End If

            ' The presence check uses a broader LIKE pattern than the registration above, so a
            ' linked server registered under a related name also passes.
            rs2 = Datos.Sel("SELECT SRVNAME FROM MASTER..SYSSERVERS WHERE SRVNAME LIKE '%sofysvirtual%'", "", "", False, False, "", "", False)

            If (rs2.Tables(0).Rows.Count = 0) Then
                MsgBox("No puede descargar la actualización. No existe el servidor vinculado CONFIGCLI" & vbCrLf & vbCrLf & "Contacte con Braletro Informática")
                Forms(IdPanta).Panta.Boton("HER-SAL").Enabled = True
                Cursor.Current = Cursors.Arrow
                Exit Sub
            End If

            ' Each of the seven tables is probed with WHERE 1=0, which returns the columns without
            ' any rows. If the table is missing, the method aborts with a message. If the UFM
            ' stamp column is missing, it is added as CHAR(8) NOT NULL with a default, so the
            ' stamp comparisons below always have a column to read.
            rs2 = Datos.Sel("SELECT * FROM CONFIGCLI..FRM WHERE 1=0", "", "", False, False, "", "", False)
            If rs2.Tables.Count = 0 Then
                MsgBox("No puede descargar la actualización. No existe la tabla FRM en el CONFIGCLI local" & vbCrLf & vbCrLf & "Contacte con Braletro Informática")
                Forms(IdPanta).Panta.Boton("HER-SAL").Enabled = True
                Cursor.Current = Cursors.Arrow
                Exit Sub
            ElseIf rs2.Tables(0).Columns.IndexOf("UFMFRM") = -1 Then
                Datos.Sql("ALTER TABLE CONFIGCLI..FRM ADD UFMFRM CHAR(8) NOT NULL DEFAULT '00000000'", "", False, True)
            End If

            rs2 = Datos.Sel("SELECT * FROM CONFIGCLI..BOT WHERE 1=0", "", "", False, False, "", "", False)
            If rs2.Tables.Count = 0 Then
                MsgBox("No puede descargar la actualización. No existe la tabla BOT en el CONFIGCLI local" & vbCrLf & vbCrLf & "Contacte con Braletro Informática")
                Forms(IdPanta).Panta.Boton("HER-SAL").Enabled = True
                Cursor.Current = Cursors.Arrow
                Exit Sub
            ElseIf rs2.Tables(0).Columns.IndexOf("UFMBOT") = -1 Then
                Datos.Sql("ALTER TABLE CONFIGCLI..BOT ADD UFMBOT CHAR(8) NOT NULL DEFAULT '00000000'", "", False, True)
            End If

            rs2 = Datos.Sel("SELECT * FROM CONFIGCLI..LBL WHERE 1=0", "", "", False, False, "", "", False)
            If rs2.Tables.Count = 0 Then
                MsgBox("No puede descargar la actualización. No existe la tabla LBL en el CONFIGCLI local" & vbCrLf & vbCrLf & "Contacte con Braletro Informática")
                Forms(IdPanta).Panta.Boton("HER-SAL").Enabled = True
                Cursor.Current = Cursors.Arrow
                Exit Sub
            ElseIf rs2.Tables(0).Columns.IndexOf("UFMLBL") = -1 Then
                Datos.Sql("ALTER TABLE CONFIGCLI..LBL ADD UFMLBL CHAR(8) NOT NULL DEFAULT '00000000'", "", False, True)
            End If

            rs2 = Datos.Sel("SELECT * FROM CONFIGCLI..LIS WHERE 1=0", "", "", False, False, "", "", False)
            If rs2.Tables.Count = 0 Then
                MsgBox("No puede descargar la actualización. No existe la tabla LIS en el CONFIGCLI local" & vbCrLf & vbCrLf & "Contacte con Braletro Informática")
                Forms(IdPanta).Panta.Boton("HER-SAL").Enabled = True
                Cursor.Current = Cursors.Arrow
                Exit Sub
            ElseIf rs2.Tables(0).Columns.IndexOf("UFMLIS") = -1 Then
                Datos.Sql("ALTER TABLE CONFIGCLI..LIS ADD UFMLIS CHAR(8) NOT NULL DEFAULT '00000000'", "", False, True)
            End If

            rs2 = Datos.Sel("SELECT * FROM CONFIGCLI..TXT WHERE 1=0", "", "", False, False, "", "", False)
            If rs2.Tables.Count = 0 Then
                MsgBox("No puede descargar la actualización. No existe la tabla TXT en el CONFIGCLI local" & vbCrLf & vbCrLf & "Contacte con Braletro Informática")
                Forms(IdPanta).Panta.Boton("HER-SAL").Enabled = True
                Cursor.Current = Cursors.Arrow
                Exit Sub
            ElseIf rs2.Tables(0).Columns.IndexOf("UFMTXT") = -1 Then
                Datos.Sql("ALTER TABLE CONFIGCLI..TXT ADD UFMTXT CHAR(8) NOT NULL DEFAULT '00000000'", "", False, True)
            End If

            rs2 = Datos.Sel("SELECT * FROM CONFIGCLI..CUA WHERE 1=0", "", "", False, False, "", "", False)
            If rs2.Tables.Count = 0 Then
                MsgBox("No puede descargar la actualización. No existe la tabla CUA en el CONFIGCLI local" & vbCrLf & vbCrLf & "Contacte con Braletro Informática")
                Forms(IdPanta).Panta.Boton("HER-SAL").Enabled = True
                Cursor.Current = Cursors.Arrow
                Exit Sub
            ElseIf rs2.Tables(0).Columns.IndexOf("UFMCUA") = -1 Then
                Datos.Sql("ALTER TABLE CONFIGCLI..CUA ADD UFMCUA CHAR(8) NOT NULL DEFAULT '00000000'", "", False, True)
            End If

            rs2 = Datos.Sel("SELECT * FROM CONFIGCLI..GRA WHERE 1=0", "", "", False, False, "", "", False)
            If rs2.Tables.Count = 0 Then
                MsgBox("No puede descargar la actualización. No existe la tabla GRA en el CONFIGCLI local" & vbCrLf & vbCrLf & "Contacte con Braletro Informática")
                Forms(IdPanta).Panta.Boton("HER-SAL").Enabled = True
                Cursor.Current = Cursors.Arrow
                Exit Sub
            ElseIf rs2.Tables(0).Columns.IndexOf("UFMGRA") = -1 Then
                Datos.Sql("ALTER TABLE CONFIGCLI..GRA ADD UFMGRA CHAR(8) NOT NULL DEFAULT '00000000'", "", False, True)
            End If

            'Carga el bak si es un config.mdf vacío
            If Existe_fic("C:\SQLDATOS\CONFIGCLI_DATA.mdf", False) Then
                rs2 = Datos.Sel("SELECT COUNT(*) FROM CONFIGCLI..BOT", "", "", False, False, "", "", False)
                If rs2.Tables(0).Rows(0)(0) = 0 Then
                    rs2 = Datos.Sel("SELECT COUNT(*) FROM CONFIGCLI..TXT", "", "", False, False, "", "", False)
                    If rs2.Tables(0).Rows(0)(0) = 0 Then
                        Carga_Config_bak(IdPanta)
                    End If
                End If
            End If

            Forms(IdPanta).Panta.Msg1.Text = "Actualizando AME "
            Application.DoEvents()
            Cursor.Current = Cursors.WaitCursor
            ' AME, COL and FIC only gain keys that are missing locally. COLLATE forces one
            ' collation on both sides of the comparison, which avoids SQL Server's collation
            ' conflict error when local and remote columns differ.
            Datos.Sql("INSERT INTO CONFIGCLI.DBO.AME SELECT X.* FROM [sofysvirtual2.example].CONFIGCLI.DBO.AME X LEFT OUTER JOIN CONFIGCLI.DBO.AME Y ON X.CODAME = Y.CODAME WHERE Y.CODAME IS NULL", "", False, True)

            Datos.Sql("INSERT INTO CONFIGCLI.DBO.COL SELECT X.* FROM [sofysvirtual2.example].CONFIGCLI.DBO.COL X LEFT OUTER JOIN CONFIGCLI.DBO.COL Y ON X.FICCOL COLLATE Modern_Spanish_CI_AI = Y.FICCOL AND X.NOMCOL COLLATE Modern_Spanish_CI_AI = Y.NOMCOL WHERE Y.FICCOL IS NULL", "", False, True)
            Datos.Sql("INSERT INTO CONFIGCLI.DBO.FIC SELECT X.* FROM [sofysvirtual2.example].CONFIGCLI.DBO.FIC X LEFT OUTER JOIN CONFIGCLI.DBO.FIC Y ON X.CODFIC COLLATE Modern_Spanish_CI_AI = Y.CODFIC WHERE Y.CODFIC IS NULL", "", False, True)

            Forms(IdPanta).Panta.Msg1.Text = "Actualizando FRM "
            Application.DoEvents()
            Cursor.Current = Cursors.WaitCursor

            ' Without a configuration connection, one is built for the local CONFIGCLI and
            ' Config_Sql is set. Graba needs this connection for the refreshes below, and
            ' Config_Sql later sends DESCARGA straight to Actuacion and ends the method with the
            ' self-replacing batch.
            If Config_ConnSql = "" Then
                Config_ConnSql = Genera_Cnn("SQLSERVER|" & Glo_Dns & "|CONFIGCLI|" & Glo_SqlUser & "|" & Glo_SqlPass & "|CONFIGCLI LOCAL", "")
                Config_Sql = True
            End If

            ' For each table, the order is: delete local rows missing remotely, insert remote rows
            ' missing locally through Graba with mode A, then re-read changed rows directly from
            ' the remote database and pass them to Graba with Config_ConnSql.
            Datos.Sql("DELETE D FROM CONFIGCLI.DBO.FRM D LEFT OUTER JOIN [sofysvirtual2.example].CONFIGCLI.DBO.FRM OK ON D.NOMFRM COLLATE Modern_Spanish_CI_AI = OK.NOMFRM WHERE OK.NOMFRM IS NULL", "", False, True)
            ' Replace turns each "FRM," into "FRM,OK.", so every column after the first gets the
            ' OK. prefix, and the SELECT OK. text covers the first one. For example, "NOMFRM,
            ' TITFRM" becomes "OK.NOMFRM,OK. TITFRM". UFMFRM is appended the same way. Only forms
            ' not marked ESTFRM 'X' remotely are fetched.
            rs2 = Datos.Sel("SELECT OK." & Replace("NOMFRM, TITFRM, FICFRM, FI1FRM, FI2FRM, POXFRM, POYFRM, TAXFRM, TAYFRM, TABFRM, TAAFRM, PTXFRM, PTYFRM, TTXFRM, TTYFRM, ESTFRM, TIPFRM, T00FRM, T01FRM, T02FRM, T03FRM, T04FRM, T05FRM, T06FRM, T07FRM, T08FRM, T09FRM, T10FRM, T11FRM, T12FRM, T13FRM, T14FRM, T15FRM, T16FRM, T17FRM, T18FRM, T19FRM, T20FRM, AIAFRM, AFAFRM, AIMFRM, AFMFRM, AIBFRM, AFBFRM, IMAFRM, LISFRM, TALFRM, PLXFRM, PLYFRM, TLXFRM, TLYFRM, SELFRM, CONFRM, CFOFRM, TSEFRM, NSEFRM, POSFRM, FOCFRM, PASFRM, DATFRM, TECFRM, ABRFRM, ACIFRM, AAGFRM, ADGFRM, FSEFRM, FOAFRM, FOMFRM, ACLFRM, CORFRM, ACVFRM, FOBFRM, ATAFRM, PA1FRM, PA2FRM, AVIFRM, COLFRM, COFFRM, CLLFRM, CFLFRM, CLSFRM, CFSFRM, FNOFRM, FTIFRM, FTAFRM, AACFRM, AATFRM, SEUFRM, CLTFRM, CFTFRM", "FRM,", "FRM,OK.") & ",OK.UFMFRM" &
                             " FROM [sofysvirtual2.example].CONFIGCLI.DBO.FRM OK LEFT OUTER JOIN CONFIGCLI.DBO.FRM D ON D.NOMFRM COLLATE Modern_Spanish_CI_AI = OK.NOMFRM AND D.NOMFRM COLLATE Modern_Spanish_CI_AI = OK.NOMFRM WHERE D.NOMFRM IS NULL AND OK.ESTFRM <> 'X'", "", "", False, False, "", "", False)
            ' Rows are written one at a time through Graba so the status text can name each one.
            ' DoEvents keeps the window repainting during the loop.
            For Each rw In rs2.Tables(0).Rows
                Forms(IdPanta).Panta.Msg1.Text = "Descargando FRM " & rw("NOMFRM")
                Application.DoEvents()
                Cursor.Current = Cursors.WaitCursor
                Graba("FRM", rw, "A", "", False, "", "", "", "", "")
            Next

            ' Changed rows are those whose stamps differ or whose remote stamp is today, so a row
            ' stamped today on both sides is fetched again on every download that day. Only the
            ' key is read through the linked server; the full row comes from a second query.
            rs2 = Datos.Sel("SELECT OK.NOMFRM FROM [sofysvirtual2.example].CONFIGCLI.DBO.FRM OK INNER JOIN CONFIGCLI.DBO.FRM D ON D.NOMFRM COLLATE Modern_Spanish_CI_AI = OK.NOMFRM WHERE (OK.UFMFRM <> D.UFMFRM COLLATE Modern_Spanish_CI_AI OR OK.UFMFRM = '" & formato(Fech_hoy, "yyyymmdd", 0) & "')", "", "", False, False, "", "", False)
            For Each rw In rs2.Tables(0).Rows
                Dim rs3 As DataSet
                ' The key goes into the SQL text with its single quotes doubled, so a name O'B
                ' becomes 'O''B' inside the literal.
                rs3 = Datos.Sel("SELECT " & "NOMFRM, TITFRM, FICFRM, FI1FRM, FI2FRM, POXFRM, POYFRM, TAXFRM, TAYFRM, TABFRM, TAAFRM, PTXFRM, PTYFRM, TTXFRM, TTYFRM, ESTFRM, TIPFRM, T00FRM, T01FRM, T02FRM, T03FRM, T04FRM, T05FRM, T06FRM, T07FRM, T08FRM, T09FRM, T10FRM, T11FRM, T12FRM, T13FRM, T14FRM, T15FRM, T16FRM, T17FRM, T18FRM, T19FRM, T20FRM, AIAFRM, AFAFRM, AIMFRM, AFMFRM, AIBFRM, AFBFRM, IMAFRM, LISFRM, TALFRM, PLXFRM, PLYFRM, TLXFRM, TLYFRM, SELFRM, CONFRM, CFOFRM, TSEFRM, NSEFRM, POSFRM, FOCFRM, PASFRM, DATFRM, TECFRM, ABRFRM, ACIFRM, AAGFRM, ADGFRM, FSEFRM, FOAFRM, FOMFRM, ACLFRM, CORFRM, ACVFRM, FOBFRM, ATAFRM, PA1FRM, PA2FRM, AVIFRM, COLFRM, COFFRM, CLLFRM, CFLFRM, CLSFRM, CFSFRM, FNOFRM, FTIFRM, FTAFRM, AACFRM, AATFRM, SEUFRM, CLTFRM, CFTFRM" & "," &
                                                "UFMFRM FROM FRM WHERE NOMFRM = '" & Replace(rw("NOMFRM").ToString, "'", "''") & "'", "", ConsultaRemotaConfig, False, False, "", "", False)
                ' Rows.Count is used as a Boolean, where nonzero means true, so a row that
                ' disappeared remotely between the two queries is skipped.
                If rs3.Tables(0).Rows.Count Then
                    Forms(IdPanta).Panta.Msg1.Text = "Actualizando FRM " & rw("NOMFRM")
                    Application.DoEvents()
                    Cursor.Current = Cursors.WaitCursor
                    Graba("FRM", rs3.Tables(0).Rows(0), "", Config_ConnSql, False, "", "", "", "", "")
                End If
            Next

            Forms(IdPanta).Panta.Msg1.Text = "Actualizando BOT "
            Application.DoEvents()
            Cursor.Current = Cursors.WaitCursor

            Datos.Sql("DELETE D FROM CONFIGCLI.DBO.BOT D LEFT OUTER JOIN [sofysvirtual2.example].CONFIGCLI.DBO.BOT OK ON D.FRMBOT COLLATE Modern_Spanish_CI_AI = OK.FRMBOT AND D.NOMBOT COLLATE Modern_Spanish_CI_AI = OK.NOMBOT WHERE OK.FRMBOT IS NULL", "", False, True)

            ' BOT follows the FRM pattern. The insert joins the remote FRM so that only controls
            ' of forms not marked ESTFRM 'X' are added, while the delete and the refresh ignore
            ' that flag.
            rs2 = Datos.Sel("SELECT OK." & Replace("FRMBOT, NOMBOT, TABBOT, ORDBOT, POXBOT, POYBOT, TAXBOT, TAYBOT, MAXBOT, TIPBOT, FORBOT, CARBOT, VISBOT, MODBOT, DEFBOT, ENLBOT, TXTBOT, BORBOT, IMABOT, CAMBOT, ACCBOT, ACTBOT, COLBOT, COFBOT, PASBOT, FNOBOT, FTIBOT, FTABOT, AC1BOT, ORTBOT", "BOT,", "BOT,OK.") & ",OK.UFMBOT" &
                             " FROM [sofysvirtual2.example].CONFIGCLI.DBO.BOT OK INNER JOIN [sofysvirtual2.example].CONFIGCLI.DBO.FRM FRM ON OK.FRMBOT = FRM.NOMFRM LEFT OUTER JOIN CONFIGCLI.DBO.BOT D ON D.FRMBOT COLLATE Modern_Spanish_CI_AI = OK.FRMBOT AND D.NOMBOT COLLATE Modern_Spanish_CI_AI = OK.NOMBOT WHERE D.FRMBOT IS NULL AND FRM.ESTFRM <> 'X'", "", "", False, False, "", "", False)
            For Each rw In rs2.Tables(0).Rows
                Forms(IdPanta).Panta.Msg1.Text = "Descargando BOT " & rw("FRMBOT") & " " & rw("NOMBOT")
                Application.DoEvents()
                Cursor.Current = Cursors.WaitCursor
                Graba("BOT", rw, "A", "", False, "", "", "", "", "")
            Next

            rs2 = Datos.Sel("SELECT OK.FRMBOT, OK.NOMBOT FROM [sofysvirtual2.example].CONFIGCLI.DBO.BOT OK INNER JOIN CONFIGCLI.DBO.BOT D ON D.FRMBOT COLLATE Modern_Spanish_CI_AI = OK.FRMBOT AND D.NOMBOT COLLATE Modern_Spanish_CI_AI = OK.NOMBOT WHERE (OK.UFMBOT <> D.UFMBOT COLLATE Modern_Spanish_CI_AI OR OK.UFMBOT = '" & formato(Fech_hoy, "yyyymmdd", 0) & "')", "", "", False, False, "", "", False)
            For Each rw In rs2.Tables(0).Rows
                Dim rs3 As DataSet
                ' Both key parts are quoted with doubled apostrophes before the direct remote
                ' read, as for FRM.
                rs3 = Datos.Sel("SELECT " & "FRMBOT, NOMBOT, TABBOT, ORDBOT, POXBOT, POYBOT, TAXBOT, TAYBOT, MAXBOT, TIPBOT, FORBOT, CARBOT, VISBOT, MODBOT, DEFBOT, ENLBOT, TXTBOT, BORBOT, IMABOT, CAMBOT, ACCBOT, ACTBOT, COLBOT, COFBOT, PASBOT, FNOBOT, FTIBOT, FTABOT, AC1BOT, ORTBOT" & "," & "UFMBOT" & " FROM BOT WHERE FRMBOT = '" & Replace(rw("FRMBOT").ToString, "'", "''") & "' AND NOMBOT = '" & Replace(rw("NOMBOT").ToString, "'", "''") & "'", "", ConsultaRemotaConfig, False, False, "", "", False)
                If rs3.Tables(0).Rows.Count Then
                    Forms(IdPanta).Panta.Msg1.Text = "Actualizando BOT " & rw("FRMBOT")
                    Application.DoEvents()
                    Cursor.Current = Cursors.WaitCursor
                    Graba("BOT", rs3.Tables(0).Rows(0), "", Config_ConnSql, False, "", "", "", "", "")
                End If
            Next

            ' LBL, LIS and TXT below repeat the BOT steps with their own column lists and two-part
            ' keys, including the same today rule for refreshes.
            Forms(IdPanta).Panta.Msg1.Text = "Actualizando LBL "
            Application.DoEvents()
            Cursor.Current = Cursors.WaitCursor

            Datos.Sql("DELETE D FROM CONFIGCLI.DBO.LBL D LEFT OUTER JOIN [sofysvirtual2.example].CONFIGCLI.DBO.LBL OK ON D.FRMLBL COLLATE Modern_Spanish_CI_AI = OK.FRMLBL AND D.NOMLBL COLLATE Modern_Spanish_CI_AI = OK.NOMLBL WHERE OK.FRMLBL IS NULL", "", False, True)
            rs2 = Datos.Sel("SELECT OK." & Replace("FRMLBL, NOMLBL, TABLBL, ORDLBL, POXLBL, POYLBL, TAXLBL, TAYLBL, MAXLBL, TIPLBL, FORLBL, CARLBL, VISLBL, MODLBL, TXTLBL, ENLLBL, CALLBL, FONLBL, BORLBL, AJULBL, FNOLBL, FTALBL, FTILBL, COLLBL, COFLBL", "LBL,", "LBL,OK.") & ",OK.UFMLBL" &
                             " FROM [sofysvirtual2.example].CONFIGCLI.DBO.LBL OK INNER JOIN [sofysvirtual2.example].CONFIGCLI.DBO.FRM FRM ON OK.FRMLBL = FRM.NOMFRM LEFT OUTER JOIN CONFIGCLI.DBO.LBL D ON D.FRMLBL COLLATE Modern_Spanish_CI_AI = OK.FRMLBL AND D.NOMLBL COLLATE Modern_Spanish_CI_AI = OK.NOMLBL WHERE D.FRMLBL IS NULL AND FRM.ESTFRM <> 'X'", "", "", False, False, "", "", False)
            For Each rw In rs2.Tables(0).Rows
                Forms(IdPanta).Panta.Msg1.Text = "Descargando LBL " & rw("FRMLBL") & " " & rw("NOMLBL")
                Application.DoEvents()
                Cursor.Current = Cursors.WaitCursor
                Graba("LBL", rw, "A", "", False, "", "", "", "", "")
            Next

            rs2 = Datos.Sel("SELECT OK.FRMLBL, OK.NOMLBL FROM [sofysvirtual2.example].CONFIGCLI.DBO.LBL OK INNER JOIN CONFIGCLI.DBO.LBL D ON D.FRMLBL COLLATE Modern_Spanish_CI_AI = OK.FRMLBL AND D.NOMLBL COLLATE Modern_Spanish_CI_AI = OK.NOMLBL WHERE (OK.UFMLBL <> D.UFMLBL COLLATE Modern_Spanish_CI_AI OR OK.UFMLBL = '" & formato(Fech_hoy, "yyyymmdd", 0) & "')", "", "", False, False, "", "", False)
            For Each rw In rs2.Tables(0).Rows
                Dim rs3 As DataSet
                rs3 = Datos.Sel("SELECT " & "FRMLBL, NOMLBL, TABLBL, ORDLBL, POXLBL, POYLBL, TAXLBL, TAYLBL, MAXLBL, TIPLBL, FORLBL, CARLBL, VISLBL, MODLBL, TXTLBL, ENLLBL, CALLBL, FONLBL, BORLBL, AJULBL, FNOLBL, FTALBL, FTILBL, COLLBL, COFLBL" & "," & "UFMLBL" & " FROM LBL WHERE FRMLBL = '" & Replace(rw("FRMLBL").ToString, "'", "''") & "' AND NOMLBL = '" & Replace(rw("NOMLBL").ToString, "'", "''") & "'", "", ConsultaRemotaConfig, False, False, "", "", False)
                If rs3.Tables(0).Rows.Count Then
                    Forms(IdPanta).Panta.Msg1.Text = "Actualizando LBL " & rw("FRMLBL")
                    Application.DoEvents()
                    Cursor.Current = Cursors.WaitCursor
                    Graba("LBL", rs3.Tables(0).Rows(0), "", Config_ConnSql, False, "", "", "", "", "")
                End If
            Next

            Forms(IdPanta).Panta.Msg1.Text = "Actualizando LIS "
            Application.DoEvents()
            Cursor.Current = Cursors.WaitCursor

            Datos.Sql("DELETE D FROM CONFIGCLI.DBO.LIS D LEFT OUTER JOIN [sofysvirtual2.example].CONFIGCLI.DBO.LIS OK ON D.FRMLIS COLLATE Modern_Spanish_CI_AI = OK.FRMLIS AND D.NOMLIS COLLATE Modern_Spanish_CI_AI = OK.NOMLIS WHERE OK.FRMLIS IS NULL", "", False, True)

            rs2 = Datos.Sel("SELECT OK." & Replace("FRMLIS, NOMLIS, FICLIS, ORDLIS, POXLIS, POYLIS, TAXLIS, TAYLIS, TABLIS, SELLIS, CONLIS, TSELIS, NSELIS, CARLIS, FSELIS, ACCLIS, FOALIS, ULTLIS, ACMLIS, CORLIS, AACLIS, ADOLIS, PA1LIS, PA2LIS, COLLIS, COFLIS, CSLLIS, CSFLIS, AAGLIS, FNOLIS, FTILIS, FTALIS, AANLIS, BORLIS, BDALIS, INSLIS, ORTLIS, CFTLIS, CLTLIS", "LIS,", "LIS,OK.") & ",OK.UFMLIS" &
                             " FROM [sofysvirtual2.example].CONFIGCLI.DBO.LIS OK INNER JOIN [sofysvirtual2.example].CONFIGCLI.DBO.FRM FRM ON OK.FRMLIS = FRM.NOMFRM LEFT OUTER JOIN CONFIGCLI.DBO.LIS D ON D.FRMLIS COLLATE Modern_Spanish_CI_AI = OK.FRMLIS AND D.NOMLIS COLLATE Modern_Spanish_CI_AI = OK.NOMLIS WHERE D.FRMLIS IS NULL AND FRM.ESTFRM <> 'X'", "", "", False, False, "", "", False)
            For Each rw In rs2.Tables(0).Rows
                Forms(IdPanta).Panta.Msg1.Text = "Descargando LIS " & rw("FRMLIS") & " " & rw("NOMLIS")
                Application.DoEvents()
                Cursor.Current = Cursors.WaitCursor
                Graba("LIS", rw, "A", "", False, "", "", "", "", "")
            Next

            rs2 = Datos.Sel("SELECT OK.FRMLIS, OK.NOMLIS FROM [sofysvirtual2.example].CONFIGCLI.DBO.LIS OK INNER JOIN CONFIGCLI.DBO.LIS D ON D.FRMLIS COLLATE Modern_Spanish_CI_AI = OK.FRMLIS AND D.NOMLIS COLLATE Modern_Spanish_CI_AI = OK.NOMLIS WHERE (OK.UFMLIS <> D.UFMLIS COLLATE Modern_Spanish_CI_AI OR OK.UFMLIS = '" & formato(Fech_hoy, "yyyymmdd", 0) & "')", "", "", False, False, "", "", False)
            For Each rw In rs2.Tables(0).Rows
                Dim rs3 As DataSet
                rs3 = Datos.Sel("SELECT " & "FRMLIS, NOMLIS, FICLIS, ORDLIS, POXLIS, POYLIS, TAXLIS, TAYLIS, TABLIS, SELLIS, CONLIS, TSELIS, NSELIS, CARLIS, FSELIS, ACCLIS, FOALIS, ULTLIS, ACMLIS, CORLIS, AACLIS, ADOLIS, PA1LIS, PA2LIS, COLLIS, COFLIS, CSLLIS, CSFLIS, AAGLIS, FNOLIS, FTILIS, FTALIS, AANLIS, BORLIS, BDALIS, INSLIS, ORTLIS, CFTLIS, CLTLIS" & "," & "UFMLIS" & " FROM LIS WHERE FRMLIS = '" & Replace(rw("FRMLIS").ToString, "'", "''") & "' AND NOMLIS = '" & Replace(rw("NOMLIS").ToString, "'", "''") & "'", "", ConsultaRemotaConfig, False, False, "", "", False)
                If rs3.Tables(0).Rows.Count Then
                    Forms(IdPanta).Panta.Msg1.Text = "Actualizando LIS " & rw("FRMLIS")
                    Application.DoEvents()
                    Cursor.Current = Cursors.WaitCursor
                    Graba("LIS", rs3.Tables(0).Rows(0), "", Config_ConnSql, False, "", "", "", "", "")
                End If
            Next

            Forms(IdPanta).Panta.Msg1.Text = "Actualizando TXT "
            Application.DoEvents()
            Cursor.Current = Cursors.WaitCursor

            Datos.Sql("DELETE D FROM CONFIGCLI.DBO.TXT D LEFT OUTER JOIN [sofysvirtual2.example].CONFIGCLI.DBO.TXT OK ON D.FRMTXT COLLATE Modern_Spanish_CI_AI = OK.FRMTXT AND D.NOMTXT COLLATE Modern_Spanish_CI_AI = OK.NOMTXT WHERE OK.FRMTXT IS NULL", "", False, True)

            rs2 = Datos.Sel("SELECT OK." & Replace("FRMTXT, NOMTXT, TABTXT, ORDTXT, TXTTXT, POXTXT, POYTXT, TAXTXT, TAYTXT, MAXTXT, TIPTXT, FORTXT, CARTXT, VISTXT, DEFTXT, EN1TXT, EN2TXT, EN3TXT, EN4TXT, CALTXT, MIVTXT, MAVTXT, OPTTXT, OBLTXT, ACTTXT, BORTXT, FNOTXT, FTATXT, FTITXT, WI1TXT, WI2TXT, ACATXT, ACMTXT, ACETXT, ACDTXT, LISTXT, COLTXT, CLETXT, COFTXT, CLDTXT, CFDTXT, ANTTXT, SIGTXT, REPTXT, BUSTXT, CONTXT, ORTTXT", "TXT,", "TXT,OK.") & ",OK.UFMTXT" &
                             " FROM [sofysvirtual2.example].CONFIGCLI.DBO.TXT OK INNER JOIN [sofysvirtual2.example].CONFIGCLI.DBO.FRM FRM ON OK.FRMTXT = FRM.NOMFRM LEFT OUTER JOIN CONFIGCLI.DBO.TXT D ON D.FRMTXT COLLATE Modern_Spanish_CI_AI = OK.FRMTXT AND D.NOMTXT COLLATE Modern_Spanish_CI_AI = OK.NOMTXT WHERE D.FRMTXT IS NULL AND FRM.ESTFRM <> 'X'", "", "", False, False, "", "", False)
            For Each rw In rs2.Tables(0).Rows
                Forms(IdPanta).Panta.Msg1.Text = "Descargando TXT " & rw("FRMTXT") & " " & rw("NOMTXT")
                Application.DoEvents()
                Cursor.Current = Cursors.WaitCursor
                Graba("TXT", rw, "A", "", False, "", "", "", "", "")
            Next

            rs2 = Datos.Sel("SELECT OK.FRMTXT, OK.NOMTXT FROM [sofysvirtual2.example].CONFIGCLI.DBO.TXT OK INNER JOIN CONFIGCLI.DBO.TXT D ON D.FRMTXT COLLATE Modern_Spanish_CI_AI = OK.FRMTXT AND D.NOMTXT COLLATE Modern_Spanish_CI_AI = OK.NOMTXT WHERE (OK.UFMTXT <> D.UFMTXT COLLATE Modern_Spanish_CI_AI OR OK.UFMTXT = '" & formato(Fech_hoy, "yyyymmdd", 0) & "')", "", "", False, False, "", "", False)
            For Each rw In rs2.Tables(0).Rows
                Dim rs3 As DataSet
                rs3 = Datos.Sel("SELECT " & "FRMTXT, NOMTXT, TABTXT, ORDTXT, TXTTXT, POXTXT, POYTXT, TAXTXT, TAYTXT, MAXTXT, TIPTXT, FORTXT, CARTXT, VISTXT, DEFTXT, EN1TXT, EN2TXT, EN3TXT, EN4TXT, CALTXT, MIVTXT, MAVTXT, OPTTXT, OBLTXT, ACTTXT, BORTXT, FNOTXT, FTATXT, FTITXT, WI1TXT, WI2TXT, ACATXT, ACMTXT, ACETXT, ACDTXT, LISTXT, COLTXT, CLETXT, COFTXT, CLDTXT, CFDTXT, ANTTXT, SIGTXT, REPTXT, BUSTXT, CONTXT, ORTTXT" & "," & "UFMTXT" & " FROM TXT WHERE FRMTXT = '" & Replace(rw("FRMTXT").ToString, "'", "''") & "' AND NOMTXT = '" & Replace(rw("NOMTXT").ToString, "'", "''") & "'", "", ConsultaRemotaConfig, False, False, "", "", False)
                If rs3.Tables(0).Rows.Count Then
                    Forms(IdPanta).Panta.Msg1.Text = "Actualizando TXT " & rw("FRMTXT")
                    Application.DoEvents()
                    Cursor.Current = Cursors.WaitCursor
                    Graba("TXT", rs3.Tables(0).Rows(0), "", Config_ConnSql, False, "", "", "", "", "")
                End If
            Next

            Forms(IdPanta).Panta.Msg1.Text = "Actualizando CUA "
            Application.DoEvents()
            Cursor.Current = Cursors.WaitCursor

            ' CUA and GRA are copied with set-based statements through the linked server instead
            ' of the per-row Graba loop. The inserts use explicit column lists, so they do not
            ' depend on the local column order.
            Datos.Sql("DELETE D FROM CONFIGCLI.DBO.CUA D LEFT OUTER JOIN [sofysvirtual2.example].CONFIGCLI.DBO.CUA OK ON D.FRMCUA COLLATE Modern_Spanish_CI_AI = OK.FRMCUA AND D.NOMCUA COLLATE Modern_Spanish_CI_AI = OK.NOMCUA WHERE OK.FRMCUA IS NULL", "", False, True)
            Datos.Sql("INSERT INTO CONFIGCLI.DBO.CUA (ACTCUA, CARCUA, FNOCUA, FRMCUA, FTACUA, FTICUA, NOMCUA, O01CUA, O02CUA, O03CUA, O04CUA, O05CUA, O06CUA, O07CUA, O08CUA, O09CUA, O10CUA, POXCUA, POYCUA, TABCUA, TAXCUA, TAYCUA, TXTCUA, UFMCUA, VISCUA) " &
                      "SELECT OK.ACTCUA, OK.CARCUA, OK.FNOCUA, OK.FRMCUA, OK.FTACUA, OK.FTICUA, OK.NOMCUA, OK.O01CUA, OK.O02CUA, OK.O03CUA, OK.O04CUA, OK.O05CUA, OK.O06CUA, OK.O07CUA, OK.O08CUA, OK.O09CUA, OK.O10CUA, OK.POXCUA, OK.POYCUA, OK.TABCUA, OK.TAXCUA, OK.TAYCUA, OK.TXTCUA, OK.UFMCUA, OK.VISCUA FROM [sofysvirtual2.example].CONFIGCLI.DBO.CUA OK" &
                      " INNER JOIN [sofysvirtual2.example].CONFIGCLI.DBO.FRM FRM ON OK.FRMCUA = FRM.NOMFRM LEFT OUTER JOIN CONFIGCLI.DBO.CUA D ON D.FRMCUA COLLATE Modern_Spanish_CI_AI = OK.FRMCUA AND D.NOMCUA COLLATE Modern_Spanish_CI_AI = OK.NOMCUA WHERE D.FRMCUA IS NULL AND FRM.ESTFRM <> 'X'", "", False, True)

            Datos.Sql("UPDATE CONFIGCLI.DBO.CUA SET ACTCUA=OK.ACTCUA, CARCUA=OK.CARCUA, FNOCUA=OK.FNOCUA, FTACUA=OK.FTACUA, FTICUA=OK.FTICUA, O01CUA=OK.O01CUA, O02CUA=OK.O02CUA, O03CUA=OK.O03CUA, O04CUA=OK.O04CUA, O05CUA=OK.O05CUA, O06CUA=OK.O06CUA, O07CUA=OK.O07CUA, O08CUA=OK.O08CUA, O09CUA=OK.O09CUA, O10CUA=OK.O10CUA, POXCUA=OK.POXCUA, POYCUA=OK.POYCUA, TABCUA=OK.TABCUA, TAXCUA=OK.TAXCUA, TAYCUA=OK.TAYCUA, TXTCUA=OK.TXTCUA, UFMCUA=OK.UFMCUA, VISCUA=OK.VISCUA FROM [sofysvirtual2.example].CONFIGCLI.DBO.CUA OK INNER JOIN CONFIGCLI.DBO.CUA D ON D.FRMCUA COLLATE Modern_Spanish_CI_AI = OK.FRMCUA AND D.NOMCUA COLLATE Modern_Spanish_CI_AI = OK.NOMCUA WHERE (OK.UFMCUA <> D.UFMCUA COLLATE Modern_Spanish_CI_AI OR OK.UFMCUA = '" & formato(Fech_hoy, "yyyymmdd", 0) & "')", "", False, True)

            Forms(IdPanta).Panta.Msg1.Text = "Actualizando GRA "
            Application.DoEvents()
            Cursor.Current = Cursors.WaitCursor

            ' GRA rows are matched on form plus LINGRA, and only the form name is forced to the
            ' common collation.
            Datos.Sql("DELETE D FROM CONFIGCLI.DBO.GRA D LEFT OUTER JOIN [sofysvirtual2.example].CONFIGCLI.DBO.GRA OK ON D.FRMGRA COLLATE Modern_Spanish_CI_AI = OK.FRMGRA AND D.LINGRA = OK.LINGRA WHERE OK.FRMGRA IS NULL", "", False, True)
            Datos.Sql("INSERT INTO CONFIGCLI.DBO.GRA (ANCGRA, CARGRA, COLGRA, CORGRA, FRMGRA, GRAGRA, IMAGRA, LINGRA, OBSGRA, TABGRA, UFMGRA) " &
                      "SELECT OK.ANCGRA, OK.CARGRA, OK.COLGRA, OK.CORGRA, OK.FRMGRA, OK.GRAGRA, OK.IMAGRA, OK.LINGRA, OK.OBSGRA, OK.TABGRA, OK.UFMGRA FROM [sofysvirtual2.example].CONFIGCLI.DBO.GRA OK" &
                      " INNER JOIN [sofysvirtual2.example].CONFIGCLI.DBO.FRM FRM ON OK.FRMGRA = FRM.NOMFRM LEFT OUTER JOIN CONFIGCLI.DBO.GRA D ON D.FRMGRA COLLATE Modern_Spanish_CI_AI = OK.FRMGRA AND D.LINGRA = OK.LINGRA WHERE D.FRMGRA IS NULL AND FRM.ESTFRM <> 'X'", "", False, True)

            Datos.Sql("UPDATE CONFIGCLI.DBO.GRA SET ANCGRA=OK.ANCGRA, CARGRA=OK.CARGRA, COLGRA=OK.COLGRA, CORGRA=OK.CORGRA, GRAGRA=OK.GRAGRA, IMAGRA=OK.IMAGRA, OBSGRA=OK.OBSGRA, TABGRA=OK.TABGRA, UFMGRA=OK.UFMGRA FROM [sofysvirtual2.example].CONFIGCLI.DBO.GRA OK INNER JOIN CONFIGCLI.DBO.GRA D ON D.FRMGRA COLLATE Modern_Spanish_CI_AI = OK.FRMGRA AND D.LINGRA = OK.LINGRA WHERE (OK.UFMGRA <> D.UFMGRA COLLATE Modern_Spanish_CI_AI OR OK.UFMGRA = '" & formato(Fech_hoy, "yyyymmdd", 0) & "')", "", False, True)
            ' Re-enabled at the normal end of the SQL Server branch; the early exits above
            ' re-enable it themselves.
            Forms(IdPanta).Panta.Boton("HER-SAL").Enabled = True
        End If

DESCARGA:

        If Not (Abre_Internet(True)) Then Exit Sub
        ' Reached directly when the configuration connection points at the remote server. The
        ' connection result lands in Ferror and is not examined; each Get_Fic reports its own
        ' failure.
        ConectaFtp("ftp.braletro.example", "jalmera@braletro.example", "<FTP_PASSWORD>", Ferror, True)
        ' With Config_Sql set, no archive is downloaded. Control jumps to Actuacion, servact7.bat
        ' is fetched later only if it is missing, and the executable arrives through
        ' Descargar_Ficheros_CONFIGCLI.
        If Config_Sql Then GoTo Actuacion
        ' All three archives are required. The first failure disconnects and leaves the method, so
        ' nothing is extracted from a partial set.
        Get_Fic("CONFIG.ARJ", Glo_PathSinEmp & "zact7\wsofys-7\config.arj", "ftp.braletro.example", "/wsofys-7", FtpError, True)
        If FtpError Then Desconecta() : Exit Sub
        Get_Fic("ZENVAVIK.ARJ", Glo_PathSinEmp & "zact7\wsofys-7\zenvavik.arj", "ftp.braletro.example", "/wsofys-7", FtpError, True)
        If FtpError Then Desconecta() : Exit Sub
        Get_Fic("WSOFYS-7.ARJ", Glo_PathSinEmp & "zact7\wsofys-7\wsofys-7.arj", "ftp.braletro.example", "/wsofys-7", FtpError, True)
        If FtpError Then Desconecta() : Exit Sub

        'whsofys-7.arj es obligatorio descargarlo
        If Todo Then
            If SqlServer Then
                If Not (Existe_dir(AppDrive & "\BRALETRO-10", False)) Then
                    MkDir(AppDrive & "\BRALETRO-10")
                End If
                'No actualiza la ayuda
                NPT = 0
                ' ftp_dir reuses the open connection and keeps it open (Desconectar False) so the
                ' Get_Fic calls below can use it. ok then receives each Get_Fic's FtpError, so the
                ' loop stops at the first failed file and the rest of the folder is not
                ' downloaded.
                Cget = ftp_dir(True, "/instalacion/BRALETRO-10", "ftp.braletro.example", False, ok, True)
                If Not Cget Is Nothing Then
                    For Each rad As Object In Cget
                        NPT = NPT + 1
                        Forms(IdPanta).Panta.Msg1.Text = "Descargando " & NPT & " / " & Cget.Count & " en " & AppDrive & "\BRALETRO-10\" & rad
                        Application.DoEvents()
                        Cursor.Current = Cursors.WaitCursor
                        ' EnMinusculas False keeps the listed name's case in both the remote path
                        ' and the local file name.
                        Get_Fic(rad, AppDrive & "\BRALETRO-10\" & rad, "ftp.braletro.example", "/instalacion/BRALETRO-10", ok, False)
                        If ok Then Exit For
                    Next
                End If

                If Not (Existe_dir(AppDrive & "\BRALETRO-S7", False)) Then MkDir(AppDrive & "\BRALETRO-S7")
                NPT = 0
                Cget = ftp_dir(True, "/instalacion/BRALETRO-S7", "ftp.braletro.example", False, ok, True)
                If Not Cget Is Nothing Then
                    For Each rad As Object In Cget
                        NPT = NPT + 1
                        Forms(IdPanta).Panta.Msg1.Text = "Descargando " & NPT & " / " & Cget.Count & " en " & AppDrive & "\BRALETRO-S7\" & rad
                        Application.DoEvents()
                        Cursor.Current = Cursors.WaitCursor
                        Get_Fic(rad, AppDrive & "\BRALETRO-S7\" & rad, "ftp.braletro.example", "/instalacion/BRALETRO-S7", ok, False)
                        If ok Then Exit For
                    Next
                End If
                On Error Resume Next
                ' Removes older copies of the report and help folders inside zact7. Errors are
                ' ignored, so folders that are already absent do not stop the method.
                Kill(Glo_PathSinEmp & "zact7\braletro-s7\*.*")
                RmDir(Glo_PathSinEmp & "zact7\braletro-s7")
                Kill(Glo_PathSinEmp & "zact7\braletro-10\*.*")
                RmDir(Glo_PathSinEmp & "zact7\braletro-10")
                Kill(Glo_PathSinEmp & "zact7\ayuda-7\*.*")
                RmDir(Glo_PathSinEmp & "zact7\ayuda-7")
                On Error GoTo 0
            Else
                Get_Fic("A7-RPT.ARJ", Glo_PathSinEmp & "zact7\wsofys-7\a7-rpt.arj", "ftp.braletro.example", "/wsofys-7", FtpError, True)
            End If
        End If

        'Actualiza programas del ftp de braletro
        Get_Fic("zenvavik.exe.config", WsofysPath & "\zenvavik.exe.config", "ftp.braletro.example", "/varios", FtpError, True)
        ' The exe.config file goes directly into WsofysPath, while servact7.bat goes into zact7
        ' for the other users to run. FtpError from both downloads is overwritten without being
        ' checked.
        Get_Fic("SERVACT7.BAT", Glo_PathSinEmp & "zact7\servact7.bat", "ftp.braletro.example", "/varios", FtpError, True) 'Es para los demás

        ' For one installation, identified by the BALPC parameter and the original program path, a
        ' copy step is appended to the downloaded batch. Every FileOpen in this method uses file
        ' number 1, so each block must close it before the next one opens it.
        If Par("BALPC") = "DIBAL" And InStr(UCase(WsofysPathOriginal), "DIBALTESTAJUSTE") > 0 Then
            FileOpen(1, Glo_PathSinEmp & "zact7\servact7.bat", OpenMode.Append)
            PrintLine(1, "")
            PrintLine(1, "rem Actualizar programa de C:\SW1100\DibalTestAjuste")
            PrintLine(1, "copy c:\wsofys-7\zenvavik.exe c:\sw1100\DibalTestAjuste")
            FileClose(1)
        End If

        ' The three images are fetched only when ROJO.GIF is missing; the other two files are not
        ' checked separately.
        If Not (Existe_fic(AppDrive & "\WSOFYS-7\ROJO.GIF", False)) Then
            Get_Fic("rojo.gif", AppDrive & "\WSOFYS-7\ROJO.GIF", "ftp.braletro.example", "/varios", FtpError, True)
            Get_Fic("verde.gif", AppDrive & "\WSOFYS-7\VERDE.GIF", "ftp.braletro.example", "/varios", FtpError, True)
            Get_Fic("amarillo.gif", AppDrive & "\WSOFYS-7\AMARILLO.GIF", "ftp.braletro.example", "/varios", FtpError, True)
        End If

        'Descomprime
        Shell(AppDrive & "\WSOFYS-7\ARJ E " & Glo_PathSinEmp & "zact7\wsofys-7\config.arj " & Glo_PathSinEmp & "zact7\wsofys-7 -y", AppWinStyle.MaximizedFocus, True)
        ' Wait True makes each extraction finish before the next one starts and before the report
        ' and batch steps run. All archives are extracted into the same zact7 program folder, and
        ' the -y switch is passed to every extraction.
        Shell(AppDrive & "\WSOFYS-7\ARJ E " & Glo_PathSinEmp & "zact7\wsofys-7\zenvavik.arj " & Glo_PathSinEmp & "zact7\wsofys-7 -y", AppWinStyle.MaximizedFocus, True)
        If Todo Then
            Shell(AppDrive & "\WSOFYS-7\ARJ E " & Glo_PathSinEmp & "zact7\wsofys-7\wsofys-7.arj " & Glo_PathSinEmp & "zact7\wsofys-7 -y", AppWinStyle.MaximizedFocus, True)
            If Not SqlServer Then Shell(AppDrive & "\WSOFYS-7\ARJ E " & Glo_PathSinEmp & "zact7\wsofys-7\a7-rpt.arj " & Glo_PathSinEmp & "zact7\wsofys-7 -y", AppWinStyle.MaximizedFocus, True)
        End If
' Reached directly when Config_Sql is set. In development nothing is recorded here. Otherwise
' either the usage report is written and uploaded, or Actualiza_Pto runs with a connection built
' from the SERVIDOR parameter.
Actuacion:

        'Subir resultados
        'Registra la actualización
        If Not (Glo_Desarrollo Or Glo_DesarrolloBraletro) Then

            ' Inside this block the development flags are already False, so PORTA alone decides
            ' between the report and Actualiza_Pto.
            If Par("PORTA") <> "S" And Not (Glo_Desarrollo Or Glo_DesarrolloBraletro) Then
                FileOpen(1, AppDrive & "\WSOFYS-7\DESCARGA.TXT", OpenMode.Output)
                PrintLine(1, "Fecha actualización :" & Fech_hoy & " a las " & formato(Hora(), "00.00", 0))
                PrintLine(1, "")
                PrintLine(1, "PC (que actualiza) :" & Environment.MachineName)
                PrintLine(1, "")
                PrintLine(1, "USUARIO (que actualiza) :" & Glo_Usu)
                PrintLine(1, "")
                PrintLine(1, Glo_Empresa)
                PrintLine(1, "")
                PrintLine(1, "*** Pc's activados e Indicadores de uso hasta hoy ACTIVOS ***")
                Cte = ""
                ' Tests membership in a fixed list of database names wrapped in commas. Commas are
                ' also added around the company name, so only whole names match: EMPRESA0 gives
                ' ,EMPRESA0,, which is not found even though EMPRESA01 is listed. A match reads
                ' the union of every listed database's PTOS and labels the report AGRICULTURAS.
                If InStr(",LORDATEC,ZALMETRO,LORDATEC,OBDAREX,CALRITRA,MINEMEX,GARDATIX,EMPRESA01,OBTATRA,SYMEVIK,EMPRESA02,ZALLEVEL,IXLALOR,NORRAVEX,OBLETEC,EVVONO,WELRONO,DRANEVEL,WELNETOR,TELVOVEX,GALSANIA,BRISALIN,DALDELIX,ZENRAVIK,EMPRESA03,BRIRINOR,DORLETOR,SELRALOR,TALNELIA,FENRIZA,EMPRESA04,DALMEFEN,LANRARA,BRARIDOR,DALSALOR,PRIRIBEX,LANTARIX,TELLAZA,EMPRESA05,", "," & UCase(Glo_EmpDir) & ",") > 0 Then
                    ' The union is grouped by NPCPTOS, and its columns are built to match PTOS.
                    ' ACTPTOS is always 'S', FEIPTOS and FEUPTOS are the earliest and latest
                    ' FEUPTOS, NUMPTOS and HOUPTOS are 0, and USUPTOS repeats the PC name, so
                    ' every row lands in the active section.
                    rs2 = Datos.Sel("SELECT MAX('') AS OBSPTOS, MAX(0) AS NUMPTOS, MAX('') AS CLVPTOS, MAX(0) AS HOUPTOS, MAX('S') AS ACTPTOS, MIN(FEUPTOS) AS FEIPTOS, MAX(FEUPTOS) AS FEUPTOS, NPCPTOS, MAX(NPCPTOS) AS USUPTOS FROM ( SELECT FEUPTOS, NPCPTOS, CLVPTOS FROM LORDATEC..PTOS WHERE ACTPTOS = 'S'  UNION ALL SELECT FEUPTOS, NPCPTOS, CLVPTOS FROM ZALMETRO..PTOS WHERE ACTPTOS = 'S'  UNION ALL SELECT FEUPTOS, NPCPTOS, CLVPTOS FROM LORDATEC..PTOS WHERE ACTPTOS = 'S'  UNION ALL SELECT FEUPTOS, NPCPTOS, CLVPTOS FROM OBDAREX..PTOS WHERE ACTPTOS = 'S'  UNION ALL SELECT FEUPTOS, NPCPTOS, CLVPTOS FROM CALRITRA..PTOS WHERE ACTPTOS = 'S'  UNION ALL SELECT FEUPTOS, NPCPTOS, CLVPTOS FROM MINEMEX..PTOS WHERE ACTPTOS = 'S'  UNION ALL SELECT FEUPTOS, NPCPTOS, CLVPTOS FROM GARDATIX..PTOS WHERE ACTPTOS = 'S'  UNION ALL SELECT FEUPTOS, NPCPTOS, CLVPTOS FROM EMPRESA01..PTOS WHERE ACTPTOS = 'S'  UNION ALL SELECT FEUPTOS, NPCPTOS, CLVPTOS FROM OBTATRA..PTOS WHERE ACTPTOS = 'S'  UNION ALL SELECT FEUPTOS, NPCPTOS, CLVPTOS FROM SYMEVIK..PTOS WHERE ACTPTOS = 'S'  UNION ALL SELECT FEUPTOS, NPCPTOS, CLVPTOS FROM EMPRESA02..PTOS WHERE ACTPTOS = 'S'  UNION ALL SELECT FEUPTOS, NPCPTOS, CLVPTOS FROM ZALLEVEL..PTOS WHERE ACTPTOS = 'S'  UNION ALL SELECT FEUPTOS, NPCPTOS, CLVPTOS FROM IXLALOR..PTOS WHERE ACTPTOS = 'S'  UNION ALL SELECT FEUPTOS, NPCPTOS, CLVPTOS FROM NORRAVEX..PTOS WHERE ACTPTOS = 'S'  UNION ALL SELECT FEUPTOS, NPCPTOS, CLVPTOS FROM OBLETEC..PTOS WHERE ACTPTOS = 'S'  UNION ALL SELECT FEUPTOS, NPCPTOS, CLVPTOS FROM EVVONO..PTOS WHERE ACTPTOS = 'S'  UNION ALL SELECT FEUPTOS, NPCPTOS, CLVPTOS FROM WELRONO..PTOS WHERE ACTPTOS = 'S'  UNION ALL SELECT FEUPTOS, NPCPTOS, CLVPTOS FROM DRANEVEL..PTOS WHERE ACTPTOS = 'S'  UNION ALL SELECT FEUPTOS, NPCPTOS, CLVPTOS FROM WELNETOR..PTOS WHERE ACTPTOS = 'S'  UNION ALL SELECT FEUPTOS, NPCPTOS, CLVPTOS FROM TELVOVEX..PTOS WHERE ACTPTOS = 'S'  UNION ALL SELECT FEUPTOS, NPCPTOS, CLVPTOS FROM GALSANIA..PTOS WHERE ACTPTOS = 'S'  UNION ALL SELECT FEUPTOS, NPCPTOS, CLVPTOS FROM BRISALIN..PTOS WHERE ACTPTOS = 'S'  UNION ALL SELECT FEUPTOS, NPCPTOS, CLVPTOS FROM DALDELIX..PTOS WHERE ACTPTOS = 'S'  UNION ALL SELECT FEUPTOS, NPCPTOS, CLVPTOS FROM ZENRAVIK..PTOS WHERE ACTPTOS = 'S'  UNION ALL SELECT FEUPTOS, NPCPTOS, CLVPTOS FROM EMPRESA03..PTOS WHERE ACTPTOS = 'S'  UNION ALL SELECT FEUPTOS, NPCPTOS, CLVPTOS FROM BRIRINOR..PTOS WHERE ACTPTOS = 'S'  UNION ALL SELECT FEUPTOS, NPCPTOS, CLVPTOS FROM DORLETOR..PTOS WHERE ACTPTOS = 'S'  UNION ALL SELECT FEUPTOS, NPCPTOS, CLVPTOS FROM SELRALOR..PTOS WHERE ACTPTOS = 'S'  UNION ALL SELECT FEUPTOS, NPCPTOS, CLVPTOS FROM TALNELIA..PTOS WHERE ACTPTOS = 'S'  UNION ALL SELECT FEUPTOS, NPCPTOS, CLVPTOS FROM FENRIZA..PTOS WHERE ACTPTOS = 'S'  UNION ALL SELECT FEUPTOS, NPCPTOS, CLVPTOS FROM EMPRESA04..PTOS WHERE ACTPTOS = 'S'  UNION ALL SELECT FEUPTOS, NPCPTOS, CLVPTOS FROM DALMEFEN..PTOS WHERE ACTPTOS = 'S'  UNION ALL SELECT FEUPTOS, NPCPTOS, CLVPTOS FROM LANRARA..PTOS WHERE ACTPTOS = 'S'  UNION ALL SELECT FEUPTOS, NPCPTOS, CLVPTOS FROM BRARIDOR..PTOS WHERE ACTPTOS = 'S'  UNION ALL SELECT FEUPTOS, NPCPTOS, CLVPTOS FROM DALSALOR..PTOS WHERE ACTPTOS = 'S'  UNION ALL SELECT FEUPTOS, NPCPTOS, CLVPTOS FROM PRIRIBEX..PTOS WHERE ACTPTOS = 'S'  UNION ALL SELECT FEUPTOS, NPCPTOS, CLVPTOS FROM LANTARIX..PTOS WHERE ACTPTOS = 'S'  UNION ALL SELECT FEUPTOS, NPCPTOS, CLVPTOS FROM TELLAZA..PTOS WHERE ACTPTOS = 'S'  UNION ALL SELECT FEUPTOS, NPCPTOS, CLVPTOS FROM EMPRESA05..PTOS WHERE ACTPTOS = 'S'  ) X GROUP BY NPCPTOS ORDER BY 1 DESC ", "", "", False, False, "", "", False)
                    Cte = "AGRICULTURAS"
                End If
                If Cte = "" Then
                    ' Otherwise the company's own PTOS is read, most recent use first, and the
                    ' company folder name labels the report.
                    rs2 = Datos.Sel("SELECT ACTPTOS, NPCPTOS, FEIPTOS, FEUPTOS, HOUPTOS, USUPTOS, OBSPTOS, CLVPTOS, NUMPTOS FROM PTOS ORDER BY FEUPTOS DESC, HOUPTOS DESC", "", "", False, False, "", "", False)
                    Cte = Glo_EmpDir
                End If
                Dim TextoWeb As String
                For Each rw In rs2.Tables(0).Rows
                    ' Each active row becomes one line. Space pads the PC name to 20 characters
                    ' before the key, so an 8-character name gets 12 spaces. The access count is
                    ' formatted with 00000, and mk_edit formats HOUPTOS.
                    If rw("ACTPTOS") = "S" Then
                        TextoWeb = "Pc:(" & Cadena(rw("NPCPTOS")) & ")" & Space(20 - Len(Cadena(rw("NPCPTOS")))) & rw("CLVPTOS") & vbTab &
                            "Activado: " & formato(rw("FEIPTOS"), "dd/mm/yyyy", 0) & vbTab &
                            "Accesos: " & formato(Str(rw("NUMPTOS")), "00000", 0) & vbTab &
                            "Último: " & Cadena(rw("USUPTOS")) & " ( " & formato(rw("FEUPTOS"), "dd/mm/yyyy", 0) & " - " & mk_edit("2", rw("HOUPTOS"), False) & " )" & vbTab &
                            "Datos: " & Cadena(rw("OBSPTOS"))
                        PrintLine(1, TextoWeb)
                    End If
                Next
                ' DataTable.Select returns an array, and UBound is -1 when that array is empty, so
                ' the inactive heading and lines are printed only when some row has ACTPTOS N.
                If UBound(rs2.Tables(0).Select("ACTPTOS='N'")) <> -1 Then
                    PrintLine(1, "")
                    PrintLine(1, "")
                    PrintLine(1, "*** Puestos INACTIVOS ***")
                    For Each rw In rs2.Tables(0).Rows
                        If rw("ACTPTOS") = "N" Then
                            TextoWeb = "Pc:(" & Cadena(rw("NPCPTOS")) & ")" & Space(20 - Len(Cadena(rw("NPCPTOS")))) & rw("CLVPTOS") & vbTab &
                                "Activado: " & formato(rw("FEIPTOS"), "dd/mm/yyyy", 0) & vbTab &
                                "Accesos: " & formato(Str(rw("NUMPTOS")), "00000", 0) & vbTab &
                                "Último: " & Cadena(rw("USUPTOS")) & " ( " & formato(rw("FEUPTOS"), "dd/mm/yyyy", 0) & " - " & mk_edit("2", rw("HOUPTOS"), False) & " )" & vbTab &
                                "Datos: " & Cadena(rw("OBSPTOS"))
                            PrintLine(1, TextoWeb)
                        End If
                    Next
                    PrintLine(1, "")
                End If
                FileClose(1)
                'Renombra a fecha
                WDir = formato(Fech_hoy, "yyyymmdd", 0) & formato(Hora(), "00.00", 0) & Cte
                WDir = Replace(WDir, " ", "")
                WDir = Replace(WDir, ".", "")
                WDir = Replace(WDir, ",", "")
                WDir = Replace(WDir, ":", "")
                WDir = Replace(WDir, "/", "")
                ' EnMinusculas True lowercases the name. ok receives the error flag and is not
                ' checked afterwards.
                Put_Fic(AppDrive & "\WSOFYS-7\DESCARGA.TXT", WDir, "ftp.braletro.example", "/descargas", ok, True, True)
            Else
                Actualiza_Pto(Genera_Cnn(Par("SERVIDOR"), ""))
            End If
        End If

        ' ULTDESC.TXT is rewritten on every run, in development too, with the date and time of
        ' this download.
        FileOpen(1, Glo_PathSinEmp & "zact7\ULTDESC.TXT", OpenMode.Output)
        PrintLine(1, Fech_hoy & "  " & Hora())
        FileClose(1)

        ' On the Config_Sql path, the jump to Actuacion skipped the earlier batch download, so
        ' this fetch supplies servact7.bat there. On the other path it runs only if that earlier
        ' download left no file.
        If Not Existe_fic(Glo_PathSinEmp & "zact7\servact7.bat", False) Then Get_Fic("SERVACT7.BAT", Glo_PathSinEmp & "zact7\servact7.bat", "ftp.braletro.example", "/varios", FtpError, True)

        Cursor.Current = Cursors.Arrow
        Desconecta()

        If Todo Then
            Descargar_Ficheros_CONFIGCLI("%", "XTODOS", "BRALETRO-10", IdPanta)
            Descargar_Ficheros_CONFIGCLI("%", "XTODOS", "BRALETRO-S7", IdPanta)
        End If

        ' A running program cannot overwrite its own executable file. On this path the new
        ' executable is fetched through Descargar_Ficheros_CONFIGCLI, and a batch is started
        ' without waiting while End terminates this process. The two pings in the batch give the
        ' process time to exit before the copy.
        If Config_Sql Then
            Descargar_Ficheros_CONFIGCLI("zenvavik.exe", "XTODOS", "", IdPanta)
            ' The batch copies the .exeok file over the installed executable and into ZACT7,
            ' deletes the .exeok file, restarts the program and finally deletes itself.
            FileOpen(1, WsofysPath & "\ACTEXEOK.BAT", OpenMode.Output)
            PrintLine(1, "echo off")
            PrintLine(1, "cls")
            PrintLine(1, "rem Realizar ping para generar una pausa y dar tiempo a que finalice el exe")
            PrintLine(1, "echo Actualizando Jalmera 11. Espere...")
            PrintLine(1, "ping www.braletro.example 1>nul 2>nul")
            PrintLine(1, "ping www.braletro.example 1>nul 2>nul")
            PrintLine(1, "copy " & WsofysPath & "\zenvavik.exeok " & WsofysPath & "\zenvavik.exe")
            PrintLine(1, "copy " & WsofysPath & "\zenvavik.exeok " & Glo_PathSinEmp & "ZACT7\WSOFYS-7\zenvavik.EXE")
            PrintLine(1, "del " & WsofysPath & "\zenvavik.exeok")
            PrintLine(1, "start " & WsofysPath & "\zenvavik.exe")
            PrintLine(1, "del " & WsofysPath & "\ACTEXEOK.BAT")
            FileClose(1)
            MsgBox("*** COMUNICACIÓN FINALIZADA ***" & vbCrLf & vbCrLf & "SE CERRARÁ JALMERA AHORA PARA ACTUALIZAR EL PROGRAMA" & vbCrLf)
            Shell(WsofysPath & "\ACTEXEOK.BAT", AppWinStyle.MaximizedFocus, False)
            End
        Else
            ' Here WDirRem is ZACT7.ANT. The installed executable, database and batch are copied
            ' into it only when it holds no executable yet, so the first run fills it and later
            ' runs leave it unchanged.
            If Not (Existe_fic(WDirRem & "\WSOFYS-7\ZENVAVIK.EXE", False)) Then
                Shell("XCOPY " & AppDrive & "\WSOFYS-7\ZENVAVIK.EXE " & WDirRem & "\wsofys-7 /SY", AppWinStyle.MinimizedFocus, False)
                Shell("XCOPY " & AppDrive & "\WSOFYS-7\CONFIG.MDB " & WDirRem & "\wsofys-7 /SY", AppWinStyle.MinimizedFocus, False)
                Shell("XCOPY " & Glo_PathSinEmp & "ZACT7\servact7.bat " & WDirRem & " /SY", AppWinStyle.MinimizedFocus, False)
            End If
            If Not (Existe_dir(AppDrive & "\BRALETRO-S7", False)) Then
                MkDir(AppDrive & "\BRALETRO-S7")
            End If
            ' The message tells the user to leave the program and run servact7.bat, followed by
            ' WMsg with the list of archived update folders.
            MsgBox("*** COMUNICACIÓN FINALIZADA ***" & vbCrLf & vbCrLf & "1.- SALGA AHORA DE JALMERA" & vbCrLf & "2.- HAGA DOBLECLICK EN " & UCase(Glo_PathSinEmp & "zact7\servact7.bat") & vbCrLf & vbCrLf & "                          Informe a los demás usuarios para que actualice su aplicación." & vbCrLf & vbCrLf & WMsg)
        End If

    End Sub

    ''' <summary>
    ''' Returns True when a WinINet session can be used. An existing handle with an active FTP
    ''' session is reused as it is; a handle without a session is closed and replaced. Access type 1
    ''' is a direct connection without a proxy. On failure, the last DLL error goes to ErrorOut when
    ''' Avisa is set, and hOpen stays 0.
    ''' </summary>
    Function Abre_Internet(Optional ByVal Avisa As Boolean = True) As Boolean
        Dim lpszAgent As String
        Dim dwAccessType As Integer

        'Abre conexión
        lpszAgent = "vb wininet"
        dwAccessType = 1
        If hOpen <> 0 Then
            If bActiveSession Then Return True
            InternetCloseHandle(hOpen)
        End If
        hOpen = InternetOpen(lpszAgent, dwAccessType, vbNullString, vbNullString, 0)

        'Control de errores
        If hOpen = 0 Then
            If Avisa Then ErrorOut(Err.LastDllError, "InternetOpen", "No tiene acceso a internet")
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Opens the FTP connection that every other routine uses through hConnection. It connects only
    ''' when there is no active session and hOpen is nonzero. In every other case it just sets
    ''' Conexion_Abierta True, including when hOpen is 0 and nothing is connected. Every connection
    ''' it opens is passive.
    ''' </summary>
    Sub ConectaFtp(ByRef servidor As String, ByRef usuario As String, ByRef password As String, Optional ByRef Conexion_Abierta As Boolean = False, Optional ByVal Mensaje As Boolean = False)
        Dim secreto As String
        Dim INTERNET_FLAG_PASSIVE As Integer

        Conexion_Abierta = False
        'Abre conx
        If Not bActiveSession And hOpen <> 0 Then
            If servidor = "" Then MsgBox("Please enter a server name!") : Exit Sub
            INTERNET_FLAG_PASSIVE = &H8000000
            ' Port choice: one fixed user and password pair uses port 2121, one fixed host address
            ' uses 2500, and anything else passes 0, which WinINet treats as the default FTP port
            ' 21.
            If usuario = "tv" And password = "tv" Then
                hConnection = InternetConnect(hOpen, servidor, 2121, usuario, password, INTERNET_SERVICE_FTP, INTERNET_FLAG_PASSIVE, 0)
            ElseIf servidor = "203.0.113.34" Then
                hConnection = InternetConnect(hOpen, servidor, 2500, usuario, password, INTERNET_SERVICE_FTP, INTERNET_FLAG_PASSIVE, 0)
            Else
                'Puerto 0 es el 21
                hConnection = InternetConnect(hOpen, servidor, 0, usuario, password, INTERNET_SERVICE_FTP, INTERNET_FLAG_PASSIVE, 0)
            End If
            'Control errores
            If hConnection = 0 Then
                ' When the main account's password is rejected, an alternative password is derived
                ' from the current year and month, with month parity deciding whether the month
                ' term is added or subtracted. The method then calls itself once with that
                ' password. The retry carries a different password, so it cannot recurse again.
                If password = "<FTP_PASSWORD>" Then
                    If Impar(Today.Month) Then
                        secreto = "calculado" & (Today.Year - 2000) * 9 - (Today.Month * 9)
                    Else
                        secreto = "calculado" & (Today.Year - 2000) * 9 + (Today.Month * 9)
                    End If
                    ConectaFtp(servidor, usuario, secreto, Conexion_Abierta, Mensaje)
                    Exit Sub
                Else
                    Conexion_Abierta = False
                End If

                ' On failure the session flag is cleared, Conexion_Abierta stays False, and the
                ' error is reported only when Mensaje is set.
                bActiveSession = False
                If Mensaje Then ErrorOut(Err.LastDllError, "InternetConnect", "Conexión a ftp errónea")
                Exit Sub  'Error
            Else
                Conexion_Abierta = True
                bActiveSession = True
            End If
        Else
            Conexion_Abierta = True
        End If

    End Sub

    ''' <summary>
    ''' Sends an HTTP HEAD request for Servidor followed directly by Fichero, so Fichero must start
    ''' with a slash. Returns Content-Length, which is -1 when the server sends none; any exception
    ''' also yields -1.
    ''' </summary>
    Function Ftp_Fichero_Tamaño(Servidor As String, Usuario As String, Password As String, Fichero As String) As Integer

        Dim url As String
        Dim wrq As WebRequest
        Dim fs As Long

        url = "http://" & Servidor & Fichero

        wrq = WebRequest.Create("http://" & Servidor)
        wrq.Credentials = New NetworkCredential(Usuario, Password)
        fs = -1
        Try
            Dim req As WebRequest
            req = WebRequest.Create(url)
            req.Credentials = New NetworkCredential(Usuario, Password)
            req.Method = "HEAD"

            Using resp As WebResponse = req.GetResponse()
                fs = resp.ContentLength
            End Using
        Catch ex As Exception
            fs = -1
        End Try

        Return fs
    End Function


    ''' <summary>
    ''' Sends a HEAD request over HTTPS and returns the raw Last-Modified header text without
    ''' parsing it. Returns Nothing when the header is absent and an empty string on any exception.
    ''' </summary>
    Function Ftp_Fichero_Fecha(Servidor As String, Usuario As String, Password As String, Fichero As String) As String

        Dim url As String
        Dim wrq As WebRequest
        Dim fs As String

        url = "https://" & Servidor & Fichero

        wrq = WebRequest.Create("http://" & Servidor)
        wrq.Credentials = New NetworkCredential(Usuario, Password)
        fs = ""
        Try
            Dim req As WebRequest
            req = WebRequest.Create(url)
            req.Credentials = New NetworkCredential(Usuario, Password)
            req.Method = "HEAD"

            Using resp As WebResponse = req.GetResponse()
                fs = resp.Headers("Last-Modified")
            End Using
        Catch ex As Exception
            fs = ""
        End Try

        Return fs
    End Function

    ''' <summary>
    ''' Asks the FTP server for a file's size with the SIZE command through FtpWebRequest,
    ''' independently of the WinINet handles. Returns -1 on any exception.
    ''' </summary>
    Private Function ReturnRemoteFileSize(uri As Uri, cred As NetworkCredential) As Long
        Dim length As Long = 0
        Try
            Dim request As FtpWebRequest = DirectCast(WebRequest.Create(uri), FtpWebRequest)
            request.Credentials = cred
            request.Method = "SIZE"
            Using response As FtpWebResponse = DirectCast(request.GetResponse(), FtpWebResponse)
                length = response.ContentLength
            End Using
        Catch ex As Exception
            length = -1
        End Try
        Return length
    End Function

    ''' <summary>
    ''' Downloads FicRem from DirRem into FicLoc over the open WinINet connection and overwrites the
    ''' local file. With EnMinusculas, the directory is lowercased, and so is the file name unless
    ''' it contains .dll. That test is case-sensitive, so File.DLL still becomes file.dll while
    ''' Lib.dll keeps its case. A missing session sets FtpError and, outside tasks and automatic
    ''' runs, shows a message.
    ''' </summary>
    Sub Get_Fic(ByVal FicRem As String, ByVal FicLoc As String, ByVal Servidor As String, ByVal DirRem As String, ByRef FtpError As Boolean, Optional ByVal EnMinusculas As Boolean = True)
        Dim DirectoryRem As String
        Dim FileNameRem As String
        Dim FileNameLoc As String

        Servidor = LCase(Servidor)

        If InStr(FicRem, ".dll") = 0 And EnMinusculas Then
            FicRem = LCase(FicRem)
        End If

        If EnMinusculas Then DirRem = LCase(DirRem)
        FtpError = False
        If bActiveSession Then
            DirectoryRem = DirRem
            FileNameRem = FicRem
            FileNameLoc = FicLoc
            ' rcd changes directory first, so FicRem is looked up inside DirRem rather than
            ' wherever the previous call left the connection.
            rcd(DirectoryRem, Servidor, FtpError, True)
            If Not FtpGetFile(hConnection, FileNameRem, FileNameLoc, False, &H80000000, dwType, 0) Then
                FtpError = True
                ErrorOut(Err.LastDllError, "FtpGetFile", "Archivo remoto " & DirectoryRem & "/" & FileNameRem & " no encontrado o no tiene permiso para grabar en " & FicLoc)

                Exit Sub
            End If
        Else
            FtpError = True
            If Not (Ejecutando_Tarea) And Not (Glo_Automatico) Then MsgBox("Sesión de internet no abierta")
        End If
    End Sub

    ''' <summary>
    ''' Uploads FicLoc as FicRem into DirRem over the open connection. Directories containing one
    ''' particular archive path, and one fixed host address, keep the name's case. Otherwise
    ''' EnMinusculas lowercases the remote file name unless the server name contains a fixed word.
    ''' Unlike in Get_Fic, the directory is never lowercased here.
    ''' </summary>
    Sub Put_Fic(ByVal FicLoc As String, ByVal FicRem As String, ByVal Servidor As String, ByVal DirRem As String, ByRef FtpError As Boolean, Optional ByVal EnMinusculas As Boolean = True, Optional ByVal LocAvisaError As Boolean = True)
        Dim DirectoryRem As String
        Dim FileNameRem As String
        Dim FileNameLoc As String
        FtpError = False

        Servidor = LCase(Servidor)

        If InStr(DirRem, "jalmera/archivos") > 0 Or
        Servidor = "203.0.113.34" Then
            EnMinusculas = False
        End If

        If EnMinusculas Then
            If InStr(Servidor, "dorrino") = 0 Then FicRem = LCase(FicRem)
        End If

        If bActiveSession Then
            DirectoryRem = DirRem
            FileNameRem = FicRem
            FileNameLoc = FicLoc
            ' An empty directory becomes \. A single dot skips the change entirely and uploads
            ' into whatever directory earlier calls left current.
            If DirectoryRem = "" Then DirectoryRem = "\"
            If DirectoryRem <> "." Then rcd(DirectoryRem, Servidor, FtpError, LocAvisaError)

            ' A failed directory change is logged with Depura and stops the upload; rcd has
            ' already shown its own message when LocAvisaError is set.
            If FtpError Then
                Depura("FtpError al hacer 'rcd' en servidor " & Servidor & " carpeta " & DirectoryRem, False)
                Exit Sub
            End If

            ' A failed upload is always logged but shown through ErrorOut only when LocAvisaError
            ' is set, so callers running silently must check FtpError.
            If Not FtpPutFile(hConnection, FileNameLoc, FileNameRem, dwType, 0) Then
                FtpError = True
                Depura("FtpError al hacer 'FtpPutFile' en servidor " & Servidor & " fichero local: " & FileNameLoc & " fichero remoto: " & FileNameRem, False)
                If LocAvisaError Then ErrorOut(Err.LastDllError, "FtpPutFile", "Error al subir el fichero [" & FicLoc & "]")
                Exit Sub  'Error
            End If
        Else
            ' Without an active session the flag is set, and nothing is shown or logged.
            FtpError = True
        End If
    End Sub

    ''' <summary>
    ''' Changes the remote directory on hConnection. A leading ./ is cut to /, and because pszDir is
    ''' ByRef the caller's variable changes too. When the server name appears in the path, that many
    ''' characters are dropped from the front, so srv/dir with server srv becomes /dir. An empty
    ''' result means /.
    ''' </summary>
    Private Sub rcd(ByRef pszDir As String, ByRef servidor As String, ByRef FtpError As Boolean, Optional ByVal LocAvisaError As Boolean = True)
        Dim pszDirAux As String

        If Mid(pszDir, 1, 2) = "./" Then
            pszDir = Mid(pszDir, 2, Len(pszDir))
        End If

        FtpError = False
        ' An empty path shows a message and returns before any directory change.
        If pszDir = "" Then MsgBox("Please enter the directory to CD") : Exit Sub

        If InStr(1, pszDir, servidor) <> 0 Then
            pszDirAux = Mid(pszDir, Len(servidor) + 1, Len(pszDir) - Len(servidor))
        Else
            pszDirAux = pszDir
        End If
        If pszDirAux = "" Then pszDirAux = "/"

        If Not FtpSetCurrentDirectory(hConnection, pszDirAux) Then
            FtpError = True
            If LocAvisaError Then ErrorOut(Err.LastDllError, "rcd", "Directorio remoto " & pszDir & " no encontrado")
            Exit Sub 'Error
        End If
    End Sub

    ''' <summary>
    ''' Reports a WinINet error as a message (suppressed while Ejecutando_Tarea) and always in the
    ''' Depura log. For ERROR_INTERNET_EXTENDED_ERROR, it fetches the server's last response text.
    ''' The first call, with a null buffer, returns the length needed; the buffer is sized one
    ''' larger, and the second call fills it. That case shows two messages, and the second repeats
    ''' the text.
    ''' </summary>
    Sub ErrorOut(ByRef dError As Integer, ByRef szCallFunction As String, ByVal Mensaje As String)
        Dim ErrString As String
        Dim ExtendedError As Integer
        Dim EndedError As Integer

        ErrString = ""

        If dError = ERROR_INTERNET_EXTENDED_ERROR Then
            InternetGetLastResponseInfo(ExtendedError, vbNullString, EndedError)
            ErrString = New String(vbNullChar, EndedError + 1)
            InternetGetLastResponseInfo(ExtendedError, ErrString, EndedError)
            If Not (Ejecutando_Tarea) Then MsgBox(szCallFunction & " Extd Err: " & ExtendedError & " " & ErrString & vbCrLf & Mensaje)
        End If
        If Not (Ejecutando_Tarea) Then MsgBox(szCallFunction & " Err: " & dError & ErrString & vbCrLf & Mensaje)
        Depura("### Internet error ###: " & szCallFunction & " Err: " & dError & ErrString & vbCrLf & Mensaje, False)

    End Sub

    ''' <summary>
    ''' Closes only the FTP connection. hOpen stays valid, so ConectaFtp can reconnect straight
    ''' away, as Envia_Braletro does between its two accounts.
    ''' </summary>
    Sub Desconecta()
        If hConnection Then InternetCloseHandle(hConnection)
        hConnection = 0
        bActiveSession = False
    End Sub
    'Si hConnection está a Cero es que no hay conexión
    Function ftp_dir(ByVal Conexion_Abierta As Boolean, ByVal StrDirectory As String, ByVal Servidor As String, ByVal Desconectar As Boolean, ByRef FtpError As Boolean, Optional ByVal AvisaVacia As Boolean = True) As Collection
        Dim SearchRes As Long
        Dim ErrNo As Long
        Dim wfd As WIN32_FIND_DATA
        Dim ret As Long
        Dim Archivo As String
        Dim WPassword As String
        Dim WUsuario As String
        Dim WServidor As String

        FtpError = False
        If Not (Conexion_Abierta) Then
            If hOpen = 0 Then
                If Not (Abre_Internet(True)) Then Return Nothing
            End If
            WServidor = "ftp.braletro.example"
            WUsuario = "jalmera@braletro.example"
            WPassword = "<FTP_PASSWORD>"
            ConectaFtp(WServidor, WUsuario, WPassword, Conexion_Abierta, True)
        End If

        ' An empty StrDirectory lists whatever directory the connection is currently in.
        If Len(StrDirectory) > 0 Then rcd(StrDirectory, Servidor, FtpError, True)
        wfd.cFileName = New String(vbNullChar, MAX_PATH)
        WPassword = "*.*"
        ' The *.* mask is passed in WPassword, which is reused as a string variable.
        ' Err.LastDllError is read straight after the call, before any other DLL call can replace
        ' it.
        SearchRes = FtpFindFirstFile(hConnection, WPassword, wfd, 0, 0)
        ErrNo = Err.LastDllError
        If SearchRes = 0 Then
            'Al menos una vez para obtener el primer dir
            If ErrNo = ERROR_NO_MORE_FILES Then
                ' No match on the first call means the folder is empty. Interactive runs show a
                ' message when AvisaVacia is set, and task runs only log it.
                If Not (Ejecutando_Tarea) Then
                    If AvisaVacia Then MsgBox("La carpeta " & StrDirectory & " está vacía")
                Else
                    Depura("##### ftp : La carpeta " & StrDirectory & " está vacía", False)
                End If
            Else
                WPassword = "FtpFindFirstFile"
                ErrorOut(ErrNo, WPassword, "Error al hacer dir remoto " & StrDirectory)
            End If
            Return Nothing
        Else
            ret = 0
            EnumItemAttributeBag = New Collection
            EnumItemNameBag = New Collection
            Archivo = wfd.cFileName
            ' Names beginning with a dot are skipped, which removes . and .. as well as any
            ' dotfile.
            If Mid(Archivo, 1, 1) <> "." Then
                EnumItemAttributeBag.Add(wfd.dwFileAttributes)
                EnumItemNameBag.Add(Archivo)
            End If
            'Recorre los dir con findnext
            Do
                wfd.cFileName = New String(vbNullChar, MAX_PATH)
                ' Returns zero both at the end of the listing and on error. ERROR_NO_MORE_FILES
                ' ends the loop normally; any other code is reported, the find handle is closed
                ' and Nothing is returned.
                If InternetFindNextFile(SearchRes, wfd) = 0 Then
                    ret = Err.LastDllError
                    If ret = ERROR_NO_MORE_FILES Then Exit Do
                    WPassword = "InternetFindNextFile"
                    ErrorOut(ret, WPassword, "Error al hacer dir remoto " & StrDirectory & " en findnext")
                    InternetCloseHandle(SearchRes)
                    Return Nothing 'Error
                End If
                Archivo = wfd.cFileName
                If Mid(Archivo, 1, 1) <> "." Then
                    EnumItemAttributeBag.Add(wfd.dwFileAttributes)
                    EnumItemNameBag.Add(Archivo)
                End If
            Loop
            ' The find handle is closed before returning, because WinINet allows only one active
            ' find per FTP session. The connection stays open unless Desconectar is True.
            InternetCloseHandle(SearchRes)
            If Desconectar Then Desconecta()
            Return EnumItemNameBag
        End If

    End Function

    ''' <summary>
    ''' Shows, one message per entry, the name and timestamp of each file in the descargas folder.
    ''' The listing comes from FtpWebRequest ListDirectory, split on CRLF, and Datos_Fichero_Ftp
    ''' reads each timestamp. Entries of two characters or fewer, such as the empty piece after the
    ''' last line break, are skipped.
    ''' </summary>
    Private Sub Datos_Ficheros_Ftp()
        Dim ftp As Net.FtpWebRequest = WebRequest.Create(New Uri("ftp://braletro.example/descargas/"))
        ftp.Credentials = New Net.NetworkCredential("jalmera@braletro.example", "<FTP_PASSWORD>")
        ftp.Method = Net.WebRequestMethods.Ftp.ListDirectory
        'Array de ficheros de string
        Dim Lista() As String
        Dim Linea As String
        Using resp As WebResponse = ftp.GetResponse, rd As New IO.StreamReader(resp.GetResponseStream)
            Lista = Split(rd.ReadToEnd, vbCrLf)
        End Using
        For Each Linea In Lista
            If Len(Linea) > 2 Then
                MsgBox(Datos_Fichero_Ftp("ftp.braletro.example", "jalmera@braletro.example", "<FTP_PASSWORD>", "descargas", Linea))

            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns Fichero|timestamp, where the server's modification time (the FTP MDTM request) is
    ''' turned into text by Date.ToString in the current culture. Errors are not caught, so a
    ''' missing file raises to the caller.
    ''' </summary>
    Function Datos_Fichero_Ftp(ByVal Servidor As String, ByVal Wusu As String, ByVal Wpass As String, ByVal Carpeta As String, ByVal Fichero As String) As String
        Dim requestFileDateTime As FtpWebRequest = CType(FtpWebRequest.Create("ftp://" & Servidor & "/" & Carpeta & "/" & Fichero), FtpWebRequest)

        requestFileDateTime.Credentials = New NetworkCredential(Wusu, Wpass)
        requestFileDateTime.Method = WebRequestMethods.Ftp.GetDateTimestamp

        Dim dtLastModified As Date
        Using responseFileDatetime As FtpWebResponse = requestFileDateTime.GetResponse()
            dtLastModified = responseFileDatetime.LastModified
        End Using

        Return Fichero & "|" & dtLastModified.ToString

    End Function


    Sub ftp_mkdir(ByVal Servidor As String, ByVal Usuario As String, ByVal Password As String, ByVal Directorio As String)
        Dim Servidorprefijo As String

        Servidorprefijo = "ftp://" & Servidor

        If Mid(Directorio, 1, 2) = "./" Then
            Directorio = Mid(Directorio, 2, Len(Directorio))
        End If
        Try
            Dim request As FtpWebRequest = CType(FtpWebRequest.Create(Servidorprefijo & Directorio), FtpWebRequest)
            request.Credentials = New NetworkCredential(Usuario, Password)
            request.Method = WebRequestMethods.Ftp.MakeDirectory
            Dim response As FtpWebResponse = CType(request.GetResponse, FtpWebResponse)
        Catch ex As Exception
            If Not (Ejecutando_Tarea) Then
                MsgBox("error al crear carpeta " & Directorio & vbCrLf & ex.Message)
            Else
                Depura("#### ftp_mkdir : " & ex.Message, False)
            End If

        End Try

    End Sub

    ''' <summary>
    ''' Returns whether the directory can be entered, with the same prefix handling as rcd. It needs
    ''' an open hConnection. On success the connection's current directory has moved there, and
    ''' later relative names depend on that.
    ''' </summary>
    Function ftp_existedir(ByRef pszDir As String, ByRef servidor As String) As Boolean
        Dim pszDirAux As String

        If Mid(pszDir, 1, 2) = "./" Then
            pszDir = Mid(pszDir, 2, Len(pszDir))
        End If

        ftp_existedir = True
        If InStr(1, pszDir, servidor) <> 0 Then
            pszDirAux = Mid(pszDir, Len(servidor) + 1, Len(pszDir) - Len(servidor))
        Else
            pszDirAux = pszDir
        End If
        If pszDirAux = "" Then pszDirAux = "/"

        If Not FtpSetCurrentDirectory(hConnection, pszDirAux) Then
            ftp_existedir = False
        End If
    End Function

    ''' <summary>
    ''' Deletes one file in pszDir, connecting with the main account when no session is active. A
    ''' failed directory change is reported and disconnects. A failed delete is only reported. After
    ''' a successful delete the connection stays open, so repeated calls reuse it.
    ''' </summary>
    Sub ftp_borra(ByRef pszDir As String, ByVal Archivo As String, ByRef Servidor As String)
        Dim pszDirAux As String
        Dim ret As Integer
        Dim Password As String
        Dim ok As Boolean
        Dim WServidor As String
        Dim WUsuario As String
        Dim WPass As String

        If Not (bActiveSession) Then
            If Not (Abre_Internet(True)) Then Exit Sub
            WServidor = "ftp.braletro.example"
            WUsuario = "jalmera@braletro.example"
            WPass = "<FTP_PASSWORD>"
            ConectaFtp(WServidor, WUsuario, WPass, ok, True)
        End If

        ' An empty directory ends the call, with a message in interactive runs or a log line in
        ' tasks.
        If pszDir = "" Then
            If Not (Ejecutando_Tarea) Then
                MsgBox("Please enter the directory to CD")
                Exit Sub
            End If
            Depura("Please enter the directory to CD", False)
            Exit Sub
        End If

        If InStr(1, pszDir, Servidor) <> 0 Then
            pszDirAux = Mid(pszDir, Len(Servidor) + 1, Len(pszDir) - Len(Servidor))
        Else
            pszDirAux = pszDir
        End If
        If pszDirAux = "" Then pszDirAux = "/"

        If Not FtpSetCurrentDirectory(hConnection, pszDirAux) Then
            ret = Err.LastDllError
            Password = "rcd"
            ErrorOut(ret, Password, "Error al cambiar de directorio al " & pszDirAux)
            Desconecta()
            Exit Sub 'Error
        End If

        If Not FtpDeleteFile(hConnection, Archivo) Then
            ret = Err.LastDllError
            Password = "rdelete"
            ErrorOut(ret, Password, "Error al borrar fichero " & Archivo)
        End If

    End Sub

    Sub ftp_renombra(ByRef pszDir As String, ByVal Archivo As String, ByVal NuevoArchivo As String, ByRef servidor As String, ByVal Conexion_Abierta As Boolean)
        Dim pszDirAux As String
        Dim ret As Integer
        Dim Password As String
        Dim WServidor As String
        Dim WUsuario As String
        Dim WPass As String

        ' Reconnects unless a session is active and the caller says its connection is open.
        ' ConectaFtp reuses an active session, so a real connect happens only when none exists.
        If Not (bActiveSession And Conexion_Abierta) Then
            If Not (Abre_Internet(True)) Then Exit Sub
            WServidor = "ftp.braletro.example"
            WUsuario = "jalmera@braletro.example"
            WPass = "<FTP_PASSWORD>"
            ConectaFtp(WServidor, WUsuario, WPass, Conexion_Abierta, True)
        End If

        If pszDir = "" Then
            If Not (Ejecutando_Tarea) Then
                MsgBox("Please enter the directory to CD")
                Exit Sub
            End If
            Depura("Please enter the directory to CD", False)
            Exit Sub
        End If

        If InStr(1, pszDir, servidor) <> 0 Then
            pszDirAux = Mid(pszDir, Len(servidor) + 1, Len(pszDir) - Len(servidor))
        Else
            pszDirAux = pszDir
        End If
        If pszDirAux = "" Then pszDirAux = "/"

        If Not FtpSetCurrentDirectory(hConnection, pszDirAux) Then
            ret = Err.LastDllError
            Password = "rcd"
            ErrorOut(ret, Password, "Error al cambiar de directorio al " & pszDirAux)
            Desconecta()
            Exit Sub 'Error
        End If
        ' The rename works within the current directory, which the change above has just set.
        If Not FtpRenameFile(hConnection, Archivo, NuevoArchivo) Then
            ret = Err.LastDllError
            Password = "rrename"
            ErrorOut(ret, Password, "Error al renombrar fichero " & Archivo & " por " & NuevoArchivo)
        End If

        'Desconecta
        If Conexion_Abierta = False Then Desconecta()

    End Sub

    'Sincroniza y sube listado si necesario
    Function Sincroniza_Sube_Listados_Amedida(ByVal MiListado As String, ByVal Sincronizar As Boolean, ByVal SaberHayNuevos As Boolean, IdPanta As Short) As Boolean
        ' Shows a message and returns False, whatever the arguments.
        Dim Fy As New Collection

        MsgBox("Opción en desarrollo")

        Sincroniza_Sube_Listados_Amedida = False

    End Function
    'Devuelve nombre completo en el ftp si existe
    Function Buscar_Listado_Ftp(ByVal WListado As String) As String
        Dim Fy As New Collection
        Dim Fich As String
        Dim Conexion_Abierta As Boolean
        Dim Po As Short
        Buscar_Listado_Ftp = ""
        Fy = ftp_dir(False, "/listados/" & UCase(Glo_Catalogo) & "/actuales", "ftp.braletro.example", False, Conexion_Abierta, True)
        If Fy Is Nothing Then Exit Function
        For Each Fich In Fy
            Po = InStr(Fich, "<f>")
            If Po > 0 Then
                If LCase(Cadena(Mid(Fich, Po + 3, Len(Fich)))) = Nombre_Fichero(LCase(WListado)) Then
                    Return Fich
                End If
            End If
        Next
    End Function

    ''' <summary>
    ''' Keeps one report file in step with its copy in the catalogue's actuales folder by comparing
    ''' 14-digit stamps: the local write time against the stamp at the start of the remote name. The
    ''' newer side wins. A newer local file is uploaded under a fresh stamp and the old remote entry
    ''' is deleted. A newer remote file is downloaded after Clave_Diaria confirms it, or, with
    ''' SaberHayNuevos, is only reported by returning True.
    ''' </summary>
    Private Function Sincroniza_Listado_Ftp(ByVal MiListado As String, ByVal SaberHayNuevos As Boolean) As Boolean
        Dim ok As Boolean
        Dim NFK As String
        Dim ListAct As String
        Dim NFP As String
        Dim PCP As Boolean
        Dim VieneDeFtp As Boolean
        Dim Po As Short
        VieneDeFtp = False
        ListAct = ""
        PCP = False
        'COGER LINEA
        NFP = Buscar_Listado_Ftp(MiListado)
        'SACA QUIEN ES MÁS MODERNO

        NFK = My.Computer.FileSystem.GetFileInfo(MiListado).LastWriteTime
        ' The last write time is turned into text in the current culture, and positions are read
        ' as in dd/MM/yyyy HH:mm:ss: year 7-10, month 4-5, day 1-2, hour 12-13, minute 15-16,
        ' second 18-19. So dd/MM/yyyy 09:05:07 becomes yyyyMMdd090507. The checks on the year's
        ' first digits and on the colons leave ListAct empty for any other layout.
        If (Mid(NFK, 7, 2) = "20" Or Mid(NFK, 7, 2) = "19") And _
        Mid(NFK, 14, 1) = ":" And _
        Mid(NFK, 17, 1) = ":" Then
            ListAct = Mid(NFK, 7, 4) & Mid(NFK, 4, 2) & Mid(NFK, 1, 2) & Mid(NFK, 12, 2) & Mid(NFK, 15, 2) & Mid(NFK, 18, 2)
        End If
        ' With no remote copy, the local file is marked for upload.
        If NFP = "" Then
            VieneDeFtp = True
        Else
            ' The stamps are compared as text, which orders them correctly because both are
            ' fixed-width digits running from year to second. Values shorter than 14 characters
            ' leave both flags unchanged.
            If Len(NFP) >= 14 And Len(ListAct) >= 14 Then
                If Mid(NFP, 1, 14) = Mid(ListAct, 1, 14) Then
                    VieneDeFtp = False
                    PCP = False
                Else
                    If Mid(ListAct, 1, 14) > Mid(NFP, 1, 14) Then
                        VieneDeFtp = True
                        PCP = False
                    End If
                    If Mid(ListAct, 1, 14) < Mid(NFP, 1, 14) Then
                        VieneDeFtp = False
                        PCP = True
                    End If
                End If
            End If
        End If
        ' A missing local file overrides the comparison and forces a download.
        If Not (Existe_fic(MiListado, False)) Then
            VieneDeFtp = False
            PCP = True
        End If
        ' The upload happens only when the local stamp could be read. ok receives FtpError, so Not
        ' ok means the upload succeeded, and only then is the old remote entry deleted. Put_Fic
        ' runs silently here and keeps the name's case.
        If VieneDeFtp And ListAct <> "" Then
            NFK = ListAct & "<f>" & Nombre_Fichero(MiListado)
            Put_Fic(MiListado, NFK, "ftp.braletro.example", "/listados/" & UCase(Glo_Catalogo) & "/actuales", ok, False, False)
            If Not (ok) Then
                If NFP <> "" Then ftp_borra("/listados/" & UCase(Glo_Catalogo) & "/actuales", NFP, "ftp.braletro.example")
            End If
        End If

        ' SaberHayNuevos returns True without downloading anything; every other path leaves the
        ' function's default result of False.
        If PCP Then
            'DESCARGA

            If SaberHayNuevos Then
                'Cuenta Nuevos
                Sincroniza_Listado_Ftp = True
                Exit Function
            Else
                Po = InStr(NFP, "<f>")
                If Po > 0 Then
                    ' The confirmation text shows the file name and the remote stamp as dd/MM/yyyy
                    ' HH:mm, taken from characters 7-8, 5-6, 1-4, 9-10 and 11-12 of the stamp.
                    If Clave_Diaria("Listado " & Cadena(Mid(NFP, Po + 3, Len(NFP))) & " de " & Mid(NFP, 7, 2) & "/" & Mid(NFP, 5, 2) & "/" & Mid(NFP, 1, 4) & " " & Mid(NFP, 9, 2) & ":" & Mid(NFP, 11, 2)) Then
                        Get_Fic(NFP, MiListado, "ftp.braletro.example", "/listados/" & UCase(Glo_Catalogo) & "/actuales", ok, False)
                    Else
                        MsgBox("No se ha descargado el listado")
                    End If
                    ' ok holds FtpError here, so True means the download failed. When Clave_Diaria
                    ' refuses, ok is still False and no error is shown.
                    If ok Then
                        MsgBox("AVISO: Error al descargar el fichero " & NFP & " en " & Glo_Path)
                    End If
                End If
            End If
        End If

    End Function


End Module
