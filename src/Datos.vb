Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.IO
Imports Prinerex.Comun_Publico

Partial Module Datos

#Region "Definiciones"

    ''' <summary>
    ''' Routes the program's data reads either to SQL Server or to an Access path, and sets the
    ''' session globals they rely on. Inicia records the user, the company folder and today's date.
    ''' Conecta then either creates the shared SqlConnection or passes the string to Conecta_Access,
    ''' and both paths reset Usa_Conexion. Sel is the central reader: it may serve a table from
    ''' memory; otherwise it rewrites the query text for SQL Server and fills a DataSet with retries
    ''' and prompts, or it hands Access strings to Access_Sel. Sel_Mdb wraps Sel for a named
    ''' database file and restores Usa_Conexion afterwards.
    ''' </summary>
    Const Cnn_Std = "Provider=Microsoft.Jet.OLEDB.4.0;Password="""";User ID=Admin;Data Source=MY.MDB;Mode=ReadWrite;Extended Properties="""";" &
        "Jet OLEDB:System database="""";Jet OLEDB:Registry Path="""";Jet OLEDB:Database Password="""";Jet OLEDB:Engine Type=5;" &
        "Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Global Bulk Transactions=1;" &
        "Jet OLEDB:New Database Password="""";Jet OLEDB:Create System Database=False;Jet OLEDB:Encrypt Database=False;" &
        "Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:SFP=False"

    ''' <summary>
    ''' Shared connection built by Conecta and used by Sel whenever no explicit connection string is
    ''' passed. It is not opened here; SqlDataAdapter.Fill opens and closes a closed connection on
    ''' its own.
    ''' </summary>
    Private ConexionSQL As SqlConnection

    Private Property Version As String
#End Region

#Region "Conecta"

    ''' <summary>
    ''' Should run before Conecta and Sel, since the user name it stores drives the per-user
    ''' rewrites in Sel.
    ''' </summary>
    Public Sub Inicia(Lusuario As String, Path As String, EmpDir As String)
        '------------------------------------------------------
        Glo_Usu = UCase(Lusuario)
        ' EmpDir is appended straight to Path, so Path must already end in a separator. For
        ' example, "C:\App\" plus "EMP01" gives "C:\App\EMP01\".
        Glo_Path = Path & EmpDir & "\"
        ' Today's date is stored as text in day/month/year order, and the changed-date marker is
        ' cleared.
        Glo_Hoy = Format(Today, "dd/MM/yyyy") : Glo_HoyCambiado = ""

    End Sub

    ''' <summary>
    ''' When Config_Sql is set and the string mentions CONFIG in any case, nothing is created and
    ''' only Usa_Conexion is cleared.
    ''' </summary>
    Public Sub Conecta(ConnStr As String)
        '------------------------------------------------------
        If Config_Sql And InStr(UCase(ConnStr), "CONFIG") > 0 Then
            Usa_Conexion = False
            Return
        End If

        ' A string containing ".MDB" always goes to Access, even when SqlServer is on. Otherwise
        ' the string is kept in Glo_ConnStr alongside the new connection.
        If Not SqlServer Or InStr(ConnStr, ".MDB") > 0 Then
            Conecta_Access(ConnStr)
        Else
            ConexionSQL = New SqlClient.SqlConnection(ConnStr)
            Glo_ConnStr = ConnStr
        End If

        Usa_Conexion = False

    End Sub

#End Region

#Region "Funciones de Acceso a Base de Datos"

    ''' <summary>
    ''' Returns a DataSet for Query. The steps run in order: an optional memory lookup, then SQL
    ''' Server rewriting and filling, and otherwise the Access reader. The ByRef and Access-only
    ''' parameters are passed on untouched to Access_Sel.
    ''' </summary>
    Public Function Sel(Query As String, Optional Parametros As String = "", Optional ConnStr As String = "",
                        Optional Coge_Ram As Boolean = False, Optional ByRef Ha_grabado As Boolean = False, Optional ByRef Datos_Ant As Object = "",
                        Optional Modificados As String = "", Optional No_Cambies_Comillas As Boolean = False) As DataSet
        '------------------------------------------------------
        Dim Rcn As New SqlDataAdapter
        Dim Tb As New DataSet
        Dim Donde As String
        Dim Fin As Short
        Dim _SqlId As Short
        Dim Tabla_Ram As String
        Dim i As Long
        Dim Str_Error As String
        Dim Avisado As Boolean

        Avisado = False

        ' This rewrite runs before any branch, so it also affects memory and Access queries.
        If InStr(Accesos_Varios, "ALMACENALFA=1") > 0 Then
            Query = Replace(Query, "ALMARA = 1", "ALMARA = '1'")
        End If

        '>> Recupera de RAM
        '------------------------------------------------------
        Tabla_Ram = ""
        If Coge_Ram Then
            '------------------------------------------------------
            Donde = ""

            ' Takes the table name right after FROM. For "SELECT * FROM CLI WHERE ...", FROM is at
            ' 10; position 18 is a space, so three letters ("CLI") are taken. A four-letter name
            ' puts a letter at 18, so four are taken.
            _SqlId = InStr(Query, "FROM")
            If _SqlId > 0 Then
                If Mid(Query, _SqlId + 8, 1) <> " " Then
                    Tabla_Ram = Mid(Query, _SqlId + 5, 4)
                Else
                    Tabla_Ram = Mid(Query, _SqlId + 5, 3)
                End If
            End If

            _SqlId = InStr(Query, "WHERE")
            ' Everything after the first WHERE, trimmed, becomes the filter for Get_Ram.
            If _SqlId > 0 Then Donde = Trim(Mid(Query, _SqlId + 5, Len(Query) - _SqlId - 4))

            ' Only tables listed in Fics_Ram are served from memory. A hit never reaches the
            ' database, even when no rows match.
            If InStr(Fics_Ram, Tabla_Ram) > 0 Then
                Tb = Get_Ram(Tabla_Ram, Donde)

                If Tb.Tables(0).Rows.Count <> 0 Then
                    Rcn.Dispose()
                    Return Tb
                Else
                    ' An empty result is still returned with one empty DataTable, so callers can
                    ' read Tables(0) without checking.
                    Tb = New DataSet
                    Tb.Tables.Add(New DataTable)
                    Return Tb
                End If
            End If
        End If
        '------------------------------------------------------


        If (SqlServer And InStr(ConnStr, ".MDB") <= 0 And InStr(ConnStr, ".ACCDB") <= 0) Or InStr(ConnStr, "Catalog=") > 0 Then
            '------------------------------------------------------
            If Not No_Cambies_Comillas Then Query = Replace(Query, """", "'")

            If InStr(UCase(Query), "CODPAR") > 0 Then
                ' The whole query text is uppercased here, not just the matched literal.
                Query = Replace(UCase(Query), "CODPAR = 'AÑO'", "CODPAR = 'ANO'")
            End If

            ' For this company check, users outside a fixed list have some document-type filters
            ' removed. SELECTs without TOP on certain tables or joins get a row cap. For example,
            ' "SELECT * FROM DAC ..." becomes "SELECT TOP 500 * FROM DAC ...".
            If Empresa("XXXXXXXXXXXXX") Then
                If Glo_Usu <> "ADMIN" And Glo_Usu <> "LUCIA" And Glo_Usu <> "ELENA" And Glo_Usu <> "ROSARIO" Then
                    If InStr(UCase(Query), "(DOCCAC = 'ALB') AND") > 0 Then
                        Query = Replace(Query, "(DOCCAC = 'ALB') and", "")
                        Query = Replace(Query, "(DOCCAC = 'ALB') AND", "")
                    End If
                    If (InStr(Query, "FROM ARA") > 0 Or InStr(Query, "ARA INNER") > 0) And InStr(Query, " TOP ") = 0 Then
                        If Mid(Query, 1, 7) = "SELECT " Then
                            Query = "SELECT TOP 5000 " & Mid(Query, 8, Len(Query))
                        End If
                    End If
                    If ((InStr(Query, "FROM DAC") > 0) And (InStr(Query, " TOP ") = 0)) Then
                        If Mid(Query, 1, 7) = "SELECT " Then
                            Query = "SELECT TOP 500 " & Mid(Query, 8, Len(Query))
                        End If
                    End If
                    If ((InStr(Query, "CAC INNER JOIN") > 0) And (InStr(Query, " TOP ") = 0)) Then
                        If Mid(Query, 1, 7) = "SELECT " Then
                            Query = "SELECT TOP 500 " & Mid(Query, 8, Len(Query))
                        End If
                    End If
                    If ((InStr(Query, "ORDER BY FECCAC") > 0) And (InStr(Query, " TOP ") = 0)) Then
                        If Mid(Query, 1, 7) = "SELECT " Then
                            Query = "SELECT TOP 500 " & Mid(Query, 8, Len(Query))
                        End If
                    End If

                    If InStr(UCase(Query), "(DOCCFC = 'FAC') AND") > 0 Then
                        Query = Replace(Query, "(DOCCFC = 'FAC') and", "")
                        Query = Replace(Query, "(DOCCFC = 'FAC') AND", "")
                    End If

                    If ((InStr(Query, "FROM DFC") > 0) And (InStr(Query, " TOP ") = 0)) Then
                        If Mid(Query, 1, 7) = "SELECT " Then
                            Query = "SELECT TOP 500 " & Mid(Query, 8, Len(Query))
                        End If
                    End If

                    If ((InStr(Query, "CFC INNER JOIN") > 0) And (InStr(Query, " TOP ") = 0)) Then
                        If Mid(Query, 1, 7) = "SELECT " Then
                            Query = "SELECT TOP 500 " & Mid(Query, 8, Len(Query))
                        End If
                    End If
                    If ((InStr(Query, "ORDER BY FECCFC") > 0) And (InStr(Query, " TOP ") = 0)) Then
                        If Mid(Query, 1, 7) = "SELECT " Then
                            Query = "SELECT TOP 500 " & Mid(Query, 8, Len(Query))
                        End If
                    End If

                    If ((InStr(Query, "ARA INNER JOIN") > 0) And (InStr(Query, " TOP ") = 0)) Then
                        If Mid(Query, 1, 7) = "SELECT " Then
                            Query = "SELECT TOP 5000 " & Mid(Query, 8, Len(Query))
                        End If
                    End If
                End If
            End If

            ' Inserting TOP right after SELECT can leave "TOP n DISTINCT", which T-SQL rejects.
            ' These replacements swap the order with one or two spaces. For example, "SELECT
            ' DISTINCT x" becomes "SELECT TOP 500 DISTINCT x", and then "SELECT DISTINCT TOP 500
            ' x".
            Query = Replace(Query, "TOP 100  DISTINCT", "DISTINCT TOP 100")
            Query = Replace(Query, "TOP 500  DISTINCT", "DISTINCT TOP 500")
            Query = Replace(Query, "TOP 500 DISTINCT", "DISTINCT TOP 500")
            Query = Replace(Query, "TOP 5000  DISTINCT", "DISTINCT TOP 5000")
            Query = Replace(Query, "TOP 5000 DISTINCT", "DISTINCT TOP 5000")

            If Haz_Susti_Tablas Then Query = Sustituye_Tablas(Query)

            If Empresa("FALLA") Then
                If Glo_Usu = "TES" Then
                    Dim Reemplazado As Boolean = False

                    ' For one company and user, "SELECT * FROM CLI" is expanded to an explicit
                    ' column list so that EMACLI can be masked below.
                    Query = Replace(UCase(Query),
                                    "SELECT * FROM CLI",
                                    "SELECT CodCli,RzsCli,CifCli,NomCli,DirCli,PobCli,CpoCli,TelCli,TarCli,FpaCli,D1pCli,D2pCli,D3pCli,DcoCli,DppCli,DesCli,ReqCli,EnvCli,ViaCli,DelCli,RutCli,RapCli,BlqCli,MonCli,Ag2Cli,SecCli,DevCli,NfaCli,AgeCli,Te1Cli,TexCli,CadCli,Ea1Cli,Ea2Cli,PaiCli,EmaCli,WebCli,GfiCli,NmiCli,NdiCli,NmfCli,NdfCli,ComCli,BcoCli,DibCli,PbcCli,EntCli,SucCli,DigCli,CcbCli,TipCli,TdtCli,UffCli,RacCli,ImpCli,DixCli,IvaCli,Co1Cli,Co2Cli,Co3Cli,Co4Cli,PorCli,ObsCli,CueCli,RetCli,Ra1Cli,Ra2Cli,DeuCli,FacCli,IdiCli,PerCli,ClaCli,MaxCli,FeaCli,FebCli,EstCli,LisCli,Lt1Cli,Lt2Cli,Lt3Cli,Lt4Cli,Lt5Cli,Lc1Cli,Lc2Cli,Lc3Cli,Lc4Cli,Lc5Cli,PagCli,Ru1Cli,VisCli,CgoCli,SerCli,LT6CLI,LT7CLI,LT8CLI,LT9CLI,LT0CLI,LC6CLI,LC7CLI,LC8CLI,LC9CLI,LC0CLI,TTACLI,AVICLI,VALCLI,CYCCLI,RIACLI,DI1CLI,PO1CLI,PR1CLI,CP1CLI,PA1CLI,PRICLI,PABCLI,TAPCLI,AGDCLI,TR1CLI,TR2CLI,TR3CLI,RA3CLI,FP1CLI,AG3CLI,AG4CLI,AG5CLI,AG6CLI,ADECLI,BCECLI,PROCLI,CPECLI,TXRCLI,TXPCLI,TXACLI,TXFCLI,IM1FPACLI,CODFP1CLI,CLIFACCLI,IM2FPACLI,CODFP2CLI,DC1CLI,CPAICLI,TIPICLI,BICCLI,TICPCLI,USUALTCLI,USUMODCLI,BCENCLI,FCRCCLI,FCPCCLI,FCACCLI,FCFCCLI,DP1CLI,DE1CLI,NUBCOCLI,RET2CLI,REPCLI,RE1CLI,ENLCLI,EALBCLI,EFACCLI,WEBPASCLI,CVECLI,CYCCODCLI,CADPATCLI,EA3CLI,EA4CLI,CYCDIACLI,CYCANOCLI,CYCGRUCLI,CODPROCLI,CNAECLI,DPERCLI,DINICLI,NDI2CLI,NMI2CLI,NDF2CLI,NMF2CLI,MAXDIACLI,MAXDISCLI,CYCFSCLI,CYCFVCLI,CYCDECLI,IMPFACCLI,HORCLI,EDIALBCLI,DPTOCLI,CENTCLI,CARDOMCLI,EPEDCLI,CARCLI,TIPDEFCLI,FNACLI,SOCCLI,KMDCLI,ULTVISCLI,ULTFECCLI,IBACLI,WEBFRMCLI,ISNCLI,IMACLI,PEDPERCLI,SEPAB2BCLI,SEPACODCLI,SEPAORDCLI,SEPAFECCLI,ENVASNCLI,LOPDCLI,INCOTCLI,EFACTUCLI,PTCCLI,TIPIDECLI,FMODCLI,FAVCLNCLI,EFAC01CLI,EFAC02CLI,EFAC03CLI,EFAC04CLI,EFAC05CLI,EFAC06CLI,EFAC07CLI,WEBCODCLI,TR4CLI,RA4CLI,UBIPEDCLI,MARCADOCLI FROM CLI")

                    Fin = InStr(UCase(Query), "EMACLI")
                    If Fin > 0 Then
                        Dim _donde As Short = InStr(UCase(Query), "WHERE")

                        If _donde > 0 Then
                            ' Only the text up to WHERE is rewritten, so EMACLI stays a real
                            ' column in the filter. "... EMACLI FROM CLI WHERE EMACLI <> ''" keeps
                            ' its condition while the selected column becomes blank.
                            Query = Replace(UCase(Mid(Query, 1, _donde)), "EMACLI", "'' AS EMACLI") & Mid(Query, _donde + 1, Len(Query))
                            Reemplazado = True
                        End If
                    End If
                    ' Without a WHERE, every EMACLI occurrence is masked.
                    If Not Reemplazado Then
                        Query = Replace(UCase(Query), "EMACLI", "'' AS EMACLI")
                    End If
                End If
            End If

            If ConnStr <> "" Then
                ' A per-call connection is built when a string is given; otherwise the shared one
                ' from Conecta is used.
                Dim Cnn As New SqlConnection(ConnStr)
                Rcn.SelectCommand = New SqlCommand(Query, Cnn)
            Else
                Rcn.SelectCommand = New SqlCommand(Query, ConexionSQL)
            End If

            ' Allows up to 300 seconds per command before the timeout error that the retry loop
            ' below handles.
            Rcn.SelectCommand.CommandTimeout() = 300

            Depura("AccesoDatos: " & Query)

            ' The outer loop repeats the whole fill only when the user accepts the retry prompt;
            ' otherwise it runs once.
            Do
                If CTSTiempos Then i = DateTime.UtcNow.Ticks \ TimeSpan.TicksPerMillisecond

                ' Fin counts failed attempts within one pass and is reset whenever the user asks
                ' to retry.
                Fin = 0
                Str_Error = ""
                Do
                    Try
                        Rcn.Fill(Tb)
                        Exit Do
                    Catch ex As Exception
                        Str_Error = ex.ToString

                        Fin = Fin + 1
                        ' Errors are classified by their message text. Timeouts and transport
                        ' errors retry at once, up to five attempts. Network errors pause through
                        ' Retardo first. Deadlocks pause and allow up to fifteen attempts.
                        ' Anything else leaves the loop.
                        If InStr(ex.ToString, "tiempo de espera") > 0 Then
                            If Fin < 5 Then Continue Do
                        End If
                        If InStr(ex.ToString, "en el nivel del transporte") > 0 Then
                            If Fin < 5 Then Continue Do
                        End If
                        If InStr(ex.ToString, "relacionado con la red") > 0 Then
                            If Fin < 5 Then
                                Retardo(5)
                                Continue Do
                            End If
                        End If

                        If InStr(ex.ToString, "interbloqueo") > 0 Then
                            If Fin < 15 Then
                                Retardo(5)
                                Continue Do
                            End If
                        End If

                        ' An unclosed-quote error is only logged. Transport or forced-disconnect
                        ' errors during a task go to Informe. Other errors show one message box
                        ' unless the PORTA parameter is "S" or a task is running.
                        If Avisa_Error Then
                            If (InStr(ex.ToString, "Falta la comilla de cierre después de la cadena de caracteres") > 0 Or
                                        InStr(ex.ToString, "Unclosed quotation mark after the character string") > 0) Then
                                Depura("*** ERROR NO MOSTRADO ***" & ex.ToString)
                            ElseIf (Val(UCase(InStr(ex.ToString, "ERROR EN EL NIVEL DEL TRANSPORTE"))) > 0 Or
                                                Val(UCase(InStr(ex.ToString, "SE HA FORZADO LA INTERRUPCIÓN DE UNA CONEXIÓN"))) > 0) And
                                             Ejecutando_Tarea Then
                                Informe(ex.ToString)
                            ElseIf Not ((Par("PORTA") = "S") Or Ejecutando_Tarea) Then
                                If Not Avisado Then
                                    MsgBox(ex.ToString & " en " & vbLf & Query, MsgBoxStyle.Critical, "AVISO IMPORTANTE")
                                    Avisado = True
                                    '/2018-11-07
                                    If Glo_Desarrollo Then
                                        ' In development mode the user may ask for a debugging
                                        ' stop after the error.
                                        If MsgBoxResult.Yes = MsgBox("¿*** PARADA PARA DEPURAR ***?", MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2) Then
                                            _DepuraParada = ""
                                        End If
                                    End If
                                End If
                            End If

                        Else
                            Depura("### Error function Sel ### " & Query)
                        End If
                    End Try
                    Exit Do
                Loop

                ' No table means the fill failed. A retry is offered only if no message was shown
                ' in the handler, so at most one prompt appears per call.
                If Tb.Tables.Count = 0 Then
                    If Not Avisa_Error Then Depura("### Error function Sel ### " & Query)
                    If Avisa_Error And Not Ejecutando_Tarea And Not Avisado Then
                        Avisado = True
                        If MsgBoxResult.Yes = MsgBox(Str_Error & vbCrLf & vbCrLf & "¿Desea reintentar?" & vbCrLf & vbCrLf & Query,
                                                     MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2) Then
                            Continue Do
                        Else
                            '/2018-11-07
                            If Glo_Desarrollo Then
                                If MsgBoxResult.Yes = MsgBox("¿*** PARADA PARA DEPURAR ***?", MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2) Then
                                    _DepuraParada = ""
                                End If
                            End If
                        End If
                    End If

                Else
                    '/2022-08-01
                    If Tb.Tables(0).Rows.Count > 5 Then
                        ' Runs only when the first table has more than five rows.
                        Check_UltUsu()
                    End If
                End If

                Exit Do
            Loop

            If CTSTiempos Then
                Dim j = DateTime.UtcNow.Ticks \ TimeSpan.TicksPerMillisecond
                ' The elapsed milliseconds since the last fill started are compared with
                ' CTSTiempos as a threshold. Slow queries are reported with their text.
                If j - i > CTSTiempos Then
                    Controla_Braletro("Segundos-" & j - i & vbCrLf & Query, "TIEMPOS")
                End If

            End If

            Rcn.Dispose()
            Return Tb
            '------------------------------------------------------
        End If

        ' Reached for Access strings, or when SqlServer is off. The memory-lookup flag is passed
        ' on, although the lookup above has already run.
        Return Access_Sel(Query, Parametros, ConnStr, Coge_Ram, Ha_grabado, Datos_Ant, Modificados)

    End Function

    ''' <summary>
    ''' Reads from a specific database file, optionally with a password, without disturbing the
    ''' caller's Usa_Conexion setting.
    ''' </summary>
    Function Sel_Mdb(Query As String, MyMdb As String, Optional Password As String = "") As DataSet
        '------------------------------------------------------
        Dim Str_Conn As String
        Dim Ds As DataSet
        ' The current flag is saved and cleared so Genera_Cnn and Sel run without it, then
        ' restored after the read.
        Dim Usa_SqlServer As Boolean = Usa_Conexion

        Usa_Conexion = False
        Str_Conn = Genera_Cnn(MyMdb, "")

        If Password <> "" Then
            ' Fills the empty database-password slot in the generated string with the given
            ' password.
            Str_Conn = Replace(Str_Conn, "Database Password=""""", "Database Password=""" & Password & """")
        End If
        Ds = Sel(Query, "", Str_Conn, False)
        Usa_Conexion = Usa_SqlServer

        Return Ds

    End Function

#End Region

End Module
