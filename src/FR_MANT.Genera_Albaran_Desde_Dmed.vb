Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Math
Imports System.Security.Cryptography
Imports Gma.QrCodeNet.Encoding
Imports Gma.QrCodeNet.Encoding.Windows.Forms
Imports Microsoft.PointOfService
Imports System.Net.Http
Imports System.ServiceProcess
Imports System.Text.RegularExpressions
Imports [Select].Pdf

Partial Public Class FR_MANT
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Creates one delivery note (ALB header in CAC with its DAC lines) for each client in the
    ''' CliIni to CliFin range. The lines come from DMED rows dated FecIni to FecFin in cost centres
    ''' CcoIni to CcoFin. A client that already has a note with the same reference is skipped with a
    ''' warning.
    ''' </summary>
    Private Sub Genera_Albaran_Desde_Dmed(FecIni As String, FecFin As String, CliIni As String, CliFin As String, CcoIni As String, CcoFin As String)
        Dim Ds_dmed As DataSet
        Dim Ds_cli As DataSet
        Dim Ds_art As DataSet
        Dim Dr_DAC As DataRow
        Dim Dr_DMED As DataRow
        Dim Dr_DLFA As DataRow
        Dim Dr_CAC As DataRow
        Dim Nre As String
        Dim Lin As Integer
        Dim Hay_Error As Boolean
        Dim Primera As Integer = 0
        Dim Ultimo As Integer = 0
        Dim Select_clientes As String = "SELECT * FROM CLI WHERE " & Quita_and(Construct(CliIni & ":" & CliFin, "CODCLI", "N"))
        Ds_cli = Datos.Sel(Select_clientes)
        For Each Dr_DLFA In Ds_cli.Tables(0).Rows
            ' The reference depends only on the date range, so rerunning the same period finds the
            ' earlier note through NRECAC.
            Nre = "DME" & formato(FecIni, "yyyymmdd") & ":" & formato(FecFin, "yyyymmdd")
            Dim Select_cabe As String = "SELECT * FROM CAC WHERE CLICAC = " & Dr_DLFA("CODCLI") & " AND NRECAC = '" & Nre & "'"
            If Datos.Sel(Select_cabe).Tables(0).Rows.Count > 0 Then
                MsgBox("AVISO: Albarán del cliente " & Dr_DLFA("NOMCLI") & " referencia " & Nre & " ya había sido generado")
                Continue For
            End If

            ' Grouping gives one line for each distinct cost centre, article and price, with the
            ' quantities summed. Only the first Construct goes through Quita_and, and the others
            ' are appended after it.
            Dim Select_DMED As String = "SELECT CLICCO, CCOCMED, ARTDMED, PREDMED, SUM(CANDMED) AS CANTIDAD " &
                                         " FROM CMED INNER JOIN DMED ON NUMCMED = NUMDMED INNER JOIN CCO ON CCOCMED = CODCCO" &
                                         " WHERE " & Quita_and(Construct(FecIni & ":" & FecFin, "FECCMED", "F")) &
                                         Construct(Dr_DLFA("CODCLI"), "CLICCO", "N") &
                                         Construct(CcoIni & ":" & CcoFin, "CCOCMED", "A") &
                                         " GROUP BY CLICCO, CCOCMED, ARTDMED, PREDMED"
            Ds_dmed = Datos.Sel(Select_DMED)
            ' A client with no measurements gets no header and uses no counter number.
            If Ds_dmed.Tables(0).Rows.Count = 0 Then Continue For

            Dr_CAC = Datos.New_row("CAC")
            Dr_CAC("DOCCAC") = "ALB"
            Dr_CAC("TIPCAC") = "0"
            Dr_CAC("NUMCAC") = Contador_Acu(Hay_Error, "", "G", 2)

            ' Primera starts at 0, so it keeps the first generated number and Ultimo keeps the
            ' latest. If nothing is generated, the closing message reads "0 al 0".
            If Primera = 0 Then Primera = Dr_CAC("NUMCAC")
            Ultimo = Dr_CAC("NUMCAC")

            ' The query is filtered to this client, so the first grouped row holds the same client
            ' code.
            Dr_CAC("CLICAC") = Ds_dmed.Tables(0).Rows(0)("CLICCO")
            Dr_CAC("FPACAC") = Dr_DLFA("FPACLI")
            Dr_CAC("AGECAC") = Dr_DLFA("AGECLI")
            Dr_CAC("DCOCAC") = Dr_DLFA("DCOCLI")
            Dr_CAC("DPPCAC") = Dr_DLFA("DPPCLI")
            Dr_CAC("DESCAC") = Dr_DLFA("DESCLI")
            Dr_CAC("IVACAC") = Dr_DLFA("IVACLI")
            Dr_CAC("REQCAC") = Dr_DLFA("REQCLI")
            Dr_CAC("DIECAC") = Dr_DLFA("DIXCLI")
            Dr_CAC("ESTCAC") = "P"
            ' The note is dated at the end of the range, not the day it is generated.
            Dr_CAC("FECCAC") = FecFin
            Dr_CAC("HORCAC") = Hora()
            Dr_CAC("NRECAC") = Nre
            Dr_CAC("EMPCAC") = Glo_Usu
            QuitarNulos(Dr_CAC, True, False, "")
            Datos.Graba("CAC", Dr_CAC)

            Lin = 0
            For Each Dr_DMED In Ds_dmed.Tables(0).Rows
                ' Lines are numbered 10, 20, 30 in query order.
                Lin += 10
                Dr_DAC = Datos.New_row("DAC")
                Dr_DAC("DOCDAC") = Dr_CAC("DOCCAC")
                Dr_DAC("TIPDAC") = Dr_CAC("TIPCAC")
                Dr_DAC("CDCDAC") = Dr_CAC("NUMCAC")
                Dr_DAC("LINDAC") = Lin
                Dr_DAC("CODDAC") = "-"
                Dr_DAC("CANDAC") = Dr_DMED("CANTIDAD")
                Dr_DAC("CCODAC") = Dr_DMED("CCOCMED")
                Dr_DAC("ALMDAC") = Par("WAL")
                ' The description starts as the article code. When the article lookup succeeds, a
                ' space and DESART are added and the result is cut to 65 characters.
                Dr_DAC("DESDAC") = Cadena(Dr_DMED("ARTDMED"))
                Ds_art = Datos.Get_Art(Hay_Error, Dr_DMED("ARTDMED"))
                If Not Hay_Error Then
                    Dr_DAC("DESDAC") = Mid(Dr_DAC("DESDAC") + " " & Ds_art.Tables(0).Rows(0)("DESART"), 1, 65)
                End If
                Dr_DAC("PREDAC") = Dr_DMED("PREDMED")
                ' The total is computed only after quantity and price are set on the row.
                Dr_DAC("TOTDAC") = Total_Linea(Dr_DAC, "DAC")
                QuitarNulos(Dr_DAC, True, False, "")
                Datos.Graba("DAC", Dr_DAC)
            Next

            ' Header totals are recalculated once, after every line of this note has been saved.
            Actualiza_Totales_Doc("E", Dr_CAC("DOCCAC"), Dr_CAC("TIPCAC"), Dr_CAC("NUMCAC"), -1, No_Hagas_Activated, True)
        Next
        ' The reported range spans all clients processed in this run.
        MsgBox("Albaranes generados " & Primera & " al " & Ultimo)
    End Sub

End Class
