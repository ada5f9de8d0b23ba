Partial Module Version8

    ''' <summary>
    ''' Vuelve a crear las vistas SELECT * de cabecera y detalle. SQL Server fija las columnas de
    ''' una vista así al crearla, por eso cada cambio de columnas en esas tablas las rehace.
    ''' </summary>
    Public Sub Views()
        If Not SqlServer Then Exit Sub
        Dim Vistas() As String = {
            "VI_CRC_DRC", "CRC INNER JOIN DRC ON CRC.DOCCRC = DRC.DOCDRC AND CRC.TIPCRC = DRC.TIPDRC AND CRC.NUMCRC = DRC.CDCDRC",
            "VI_CPC_DPC", "CPC INNER JOIN DPC ON CPC.DOCCPC = DPC.DOCDPC AND CPC.TIPCPC = DPC.TIPDPC AND CPC.NUMCPC = DPC.CDCDPC",
            "VI_CAC_DAC", "CAC INNER JOIN DAC ON CAC.DOCCAC = DAC.DOCDAC AND CAC.TIPCAC = DAC.TIPDAC AND CAC.NUMCAC = DAC.CDCDAC",
            "VI_CFC_DFC", "CFC INNER JOIN DFC ON CFC.DOCCFC = DFC.DOCDFC AND CFC.TIPCFC = DFC.TIPDFC AND CFC.NUMCFC = DFC.CDCDFC",
            "VI_CRP_DRP", "CRP INNER JOIN DRP ON CRP.DOCCRP = DRP.DOCDRP AND CRP.TIPCRP = DRP.TIPDRP AND CRP.NUMCRP = DRP.CDPDRP",
            "VI_CPP_DPP", "CPP INNER JOIN DPP ON CPP.DOCCPP = DPP.DOCDPP AND CPP.TIPCPP = DPP.TIPDPP AND CPP.NUMCPP = DPP.CDPDPP",
            "VI_CAP_DAP", "CAP INNER JOIN DAP ON CAP.DOCCAP = DAP.DOCDAP AND CAP.TIPCAP = DAP.TIPDAP AND CAP.NUMCAP = DAP.CDPDAP",
            "VI_CFP_DFP", "CFP INNER JOIN DFP ON CFP.DOCCFP = DFP.DOCDFP AND CFP.TIPCFP = DFP.TIPDFP AND CFP.NUMCFP = DFP.CDPDFP",
            "VI_CES_DES", "CES INNER JOIN DES ON CES.ARTCES = DES.ARTDES",
            "VI_CPAR_DPAR", "CPAR INNER JOIN DPAR ON CPAR.NUMCPAR = DPAR.NUMDPAR",
            "VI_CHO_DHO", "CHO INNER JOIN DHO ON CHO.NUMCHO = DHO.CHODHO",
            "VI_CAR_COB", "CAR INNER JOIN COB ON CAR.DOCCAR = COB.DOCCOB AND CAR.TIPCAR = COB.TIPCOB AND CAR.CDCCAR = COB.CDCCOB AND CAR.NRCCAR = COB.NRCCOB",
            "VI_CPR_PAG", "CPR INNER JOIN PAG ON CPR.DOCCPR = PAG.DOCPAG AND CPR.TIPCPR = PAG.TIPPAG AND CPR.CDPCPR = PAG.CDPPAG AND CPR.NRCCPR = PAG.NRCPAG",
            "VI_CAS_DAS", "CAS INNER JOIN DAS ON CAS.TIPCAS = DAS.TIPDAS AND CAS.ASICAS = DAS.ASIDAS"}
        Dim I As Integer
        For I = 0 To UBound(Vistas) Step 2
            Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & Vistas(I) & "' AND TYPE = 'V') DROP VIEW " & Vistas(I) & " ", "", False, True)
            Sql("CREATE VIEW " & Vistas(I) & " AS SELECT * FROM " & Vistas(I + 1) & " ", "", False, True)
        Next
    End Sub

    ''' <summary>
    ''' Comprobaciones de la base de datos de la versión 8: tipos de datos e índices, valores por
    ''' defecto y permisos (SQL Server), y los datos que faltan (Errores_y_Fallos).
    ''' </summary>
    Public Sub Comprobaciones_V8()
        If SqlServer Then
            Tipos_Datos_Indices()
            Valores_Defecto()
            Permisos_Usuarios()
        End If
        Errores_y_Fallos()
    End Sub

End Module
