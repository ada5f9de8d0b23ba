Imports CrystalDecisions.CrystalReports.Engine
Imports System.Data.SqlClient
Imports CrystalDecisions.Shared
Imports CrystalDecisions.ReportSource
Imports AxEpelOcx
Imports System.Security.Cryptography
Imports MailKit.Net.Smtp
Imports MimeKit
Imports MailKit
Imports Gma.QrCodeNet.Encoding
Imports System.Drawing.Imaging
Imports System.Math

Partial Public Class FR_MANT
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every order-'0' CAC document still in state 'P' that matches the filters is copied as a new
    ''' order-'1' document. Its DAC, CAR and COB rows are moved across, and the original is marked
    ''' 'X' so a later run skips it. The new header is saved before the updates because they point
    ''' at its number.
    ''' </summary>
    Private Sub Cambia_Tipo_Albaran_Cliente_01(ByVal Fecha As String, ByVal Doc As String, ByVal Tip As String, ByVal Num As String)

        Dim Mi_Sql As String
        Dim rs As DataSet
        Dim rs1 As DataSet


        Dim New_Reg As DataRow
        Dim Rg As DataRow

        Dim Conta_Regs As Integer

        Dim Mi_Where As String
        Dim Where_Dat As String
        Dim Where_Buc As String
        Dim No_Actualizo As Boolean

        Dim I As Integer


        Conta_Regs = 0
        Mi_Where = ""


        ' Doc, Tip and Num are added together as soon as any one of them is given; Fecha is
        ' independent.
        If Not Nada(Fecha, False) Then Mi_Where = Mi_Where & Construct(Fecha, "FECCAC", "F", False)

        If Not Nada(Doc, False) Or Not Nada(Tip, False) Or Not Nada(Num, False) Then Mi_Where = Mi_Where & Construct(Doc, "DOCCAC", "A", False) & Construct(Tip, "TIPCAC", "A", False) & Construct(Num, "NUMCAC", "N", False)



        Mi_Sql = "SELECT * FROM CAC WHERE ESTCAC = 'P' AND TIPCAC = '0' " & Mi_Where

        rs = Datos.Sel(Mi_Sql, "", "", False, False, "", "", False)

        For Each Rg In rs.Tables(0).Rows

            Conta_Regs = Conta_Regs + 1

            New_Reg = Datos.New_row("CAC")

            ' New_row comes from the same table, so columns line up by index and the whole row is
            ' copied before the type and number are overwritten.
            For I = 0 To New_Reg.Table.Columns.Count - 1
                New_Reg.Item(I) = Rg.Item(I)
            Next

            New_Reg("TIPCAC") = "1"
            ' Counter 12 supplies the number for the new type-'1' document.
            New_Reg("NUMCAC") = Contador_Acu(No_Actualizo, "", "G", 12, "", "", "", "", "", "", "")

            Datos.Get_Cli(No_Actualizo, Rg("CLICAC"), "*", False)

            New_Reg("IVACAC") = "N"
            New_Reg("REQCAC") = "N"

            Datos.Graba("CAC", New_Reg, "A", "", False, "", "", "", "", "")

            ' Each moved DAC line gets the old document number put in front of its TEXDAC, keeping
            ' a trace of where it came from.
            Sql("UPDATE DAC SET TIPDAC = '1', CDCDAC = " & New_Reg("NUMCAC") & ", TEXDAC = '" & Rg("NUMCAC") & "' + ISNULL(TEXDAC,'') WHERE DOCDAC = '" & Rg("DOCCAC") & "' AND TIPDAC = '" & Rg("TIPCAC") & "' AND CDCDAC = " &
                 Rg("NUMCAC"), "", False, True)

            Sql("UPDATE CAR SET TIPCAR = '1', CDCCAR = " & New_Reg("NUMCAC") & " WHERE DOCCAR = '" & Rg("DOCCAC") & "' AND TIPCAR = '" & Rg("TIPCAC") & "' AND CDCCAR = " & Rg("NUMCAC"), "",
                False, True)

            Sql("UPDATE COB SET TIPCOB = '1', CDCCOB = " & New_Reg("NUMCAC") & " WHERE DOCCOB = '" & Rg("DOCCAC") & "' AND TIPCOB = '" & Rg("TIPCAC") & "' AND CDCCOB = " &
                 Rg("NUMCAC"), "", False, True)

            ' Totals are recalculated for both the emptied original and the new document.
            Actualiza_Totales_Doc("E", Rg("DOCCAC"), Rg("TIPCAC"), Rg("NUMCAC"), -1, No_Hagas_Activated, True)

            Actualiza_Totales_Doc("E", New_Reg("DOCCAC"), New_Reg("TIPCAC"), New_Reg("NUMCAC"), -1, No_Hagas_Activated, True)

            ' NRECAC links the original to its replacement, and ESTCAC 'X' removes it from the 'P'
            ' selection above.
            Sql("UPDATE CAC SET TXTCAC = 'PASADO', NRECAC = '" & New_Reg("NUMCAC") & "', ESTCAC = 'X' WHERE DOCCAC = '" & Rg("DOCCAC") & "' AND TIPCAC = '" & Rg("TIPCAC") & "' AND NUMCAC = " &
                Rg("NUMCAC"), "", False, True)

        Next

        ' The count message is skipped when running as a task.
        If Not Ejecutando_Tarea Then MsgBox("Se ha convertido " & Conta_Regs & " albaranes/tickets")


    End Sub

    ''' <summary>
    ''' Reverse conversion for CAP: type '1' documents become type '0' numbered by counter 8. IVACAP
    ''' and REQCAP are taken from the provider record, so Get_Pro must return at least one row or
    ''' Rows(0) fails. Only the DAP lines are moved.
    ''' </summary>
    Private Sub Cambia_Tipo_Albaran_Proveedor_10(ByVal Fecha As String, ByVal Doc As String, ByVal Tip As String, ByVal Num As String)

        Dim Mi_Sql As String
        Dim rs As DataSet
        Dim rs1 As DataSet
        Dim rs2 As DataSet

        Dim New_Reg As DataRow
        Dim Rg As DataRow

        Dim Conta_Regs As Integer

        Dim Mi_Where As String
        Dim Where_Dat As String
        Dim Where_Buc As String
        Dim No_Actualizo As Boolean

        Dim I As Integer


        Conta_Regs = 0
        Mi_Where = ""


        If Not NADA(Fecha, False) Then Mi_Where = Mi_Where & Construct(Fecha, "FECCAP", "F", False)

        If Not NADA(Doc, False) Or Not NADA(Tip, False) Or Not NADA(Num, False) Then Mi_Where = Mi_Where & Construct(Doc, "DOCCAP", "A", False) & Construct(Tip, "TIPCAP", "A", False) & Construct(Num, "NUMCAP", "N", False)



        Mi_Sql = "SELECT * FROM CAP WHERE ESTCAP = 'P' AND TIPCAP = '1' " & Mi_Where

        rs = Datos.Sel(Mi_Sql, "", "", False, False, "", "", False)

        For Each Rg In rs.Tables(0).Rows

            Conta_Regs = Conta_Regs + 1

            New_Reg = Datos.New_row("CAP")

            For I = 0 To New_Reg.Table.Columns.Count - 1
                New_Reg.Item(I) = Rg.Item(I)
            Next

            New_Reg("TIPCAP") = "0"
            New_Reg("NUMCAP") = Contador_Acu(No_Actualizo, "", "G", 8, "", "", "", "", "", "", "")

            rs2 = Datos.Get_Pro(No_Actualizo, Rg("PROCAP"), "*", False)
            New_Reg("IVACAP") = rs2.Tables(0).Rows(0)("IVAPRO")
            New_Reg("REQCAP") = rs2.Tables(0).Rows(0)("REQPRO")

            Datos.Graba("CAP", New_Reg, "A", "", False, "", "", "", "", "")

            Sql("UPDATE DAP SET TIPDAP = '0', CDPDAP = " & New_Reg("NUMCAP") & " WHERE DOCDAP = '" & Rg("DOCCAP") & "' AND TIPDAP = '" & Rg("TIPCAP") & _
                "' AND CDPDAP = " & Rg("NUMCAP"), "", False, True)

            Actualiza_Totales_Doc("R", Rg("DOCCAP"), Rg("TIPCAP"), Rg("NUMCAP"), -1, No_Hagas_Activated, True)

            Actualiza_Totales_Doc("R", New_Reg("DOCCAP"), New_Reg("TIPCAP"), New_Reg("NUMCAP"), -1, No_Hagas_Activated, True)

            Sql("UPDATE CAP SET TXTCAP = 'PASADO', NRECAP = '" & New_Reg("NUMCAP") & "', ESTCAP = 'X' WHERE DOCCAP = '" & Rg("DOCCAP") & "' AND TIPCAP = '" & Rg("TIPCAP") & "' AND NUMCAP = " &
                Rg("NUMCAP"), "", False, True)

        Next

        If Not Ejecutando_Tarea Then MsgBox("Se ha convertido " & Conta_Regs & " albaranes")


    End Sub


    ''' <summary>
    ''' CAP type '0' documents become type '1' numbered by counter 18, with IVACAP and REQCAP forced
    ''' to "N". The DAP lines move to the new document, and the original is marked 'X' with NRECAP
    ''' pointing to it.
    ''' </summary>
    Private Sub Cambia_Tipo_Albaran_Proveedor_01(ByVal Fecha As String, ByVal Doc As String, ByVal Tip As String, ByVal Num As String)

        Dim Mi_Sql As String
        Dim rs As DataSet
        Dim rs1 As DataSet

        Dim New_Reg As DataRow
        Dim Rg As DataRow

        Dim Conta_Regs As Integer

        Dim Mi_Where As String
        Dim Where_Dat As String
        Dim Where_Buc As String
        Dim No_Actualizo As Boolean

        Dim I As Integer


        Conta_Regs = 0
        Mi_Where = ""


        If Not Nada(Fecha, False) Then Mi_Where = Mi_Where & Construct(Fecha, "FECCAP", "F", False)

        If Not Nada(Doc, False) Or Not Nada(Tip, False) Or Not Nada(Num, False) Then Mi_Where = Mi_Where & Construct(Doc, "DOCCAP", "A", False) & Construct(Tip, "TIPCAP", "A", False) & Construct(Num, "NUMCAP", "N", False)



        Mi_Sql = "SELECT * FROM CAP WHERE ESTCAP = 'P' AND TIPCAP = '0' " & Mi_Where

        rs = Datos.Sel(Mi_Sql, "", "", False, False, "", "", False)

        For Each Rg In rs.Tables(0).Rows

            Conta_Regs = Conta_Regs + 1

            New_Reg = Datos.New_row("CAP")

            For I = 0 To New_Reg.Table.Columns.Count - 1
                New_Reg.Item(I) = Rg.Item(I)
            Next

            New_Reg("TIPCAP") = "1"
            New_Reg("NUMCAP") = Contador_Acu(No_Actualizo, "", "G", 18, "", "", "", "", "", "", "")

            rs1 = Datos.Get_Pro(No_Actualizo, Rg("PROCAP"), "*", False)
            New_Reg("IVACAP") = "N"
            New_Reg("REQCAP") = "N"

            Datos.Graba("CAP", New_Reg, "A", "", False, "", "", "", "", "")

            Sql("UPDATE DAP SET TIPDAP = '1', CDPDAP = " & New_Reg("NUMCAP") & " WHERE DOCDAP = '" & Rg("DOCCAP") & "' AND TIPDAP = '" & Rg("TIPCAP") & _
                "' AND CDPDAP = " & Rg("NUMCAP"), "", False, True)

            Actualiza_Totales_Doc("R", Rg("DOCCAP"), Rg("TIPCAP"), Rg("NUMCAP"), -1, No_Hagas_Activated, True)

            Actualiza_Totales_Doc("R", New_Reg("DOCCAP"), New_Reg("TIPCAP"), New_Reg("NUMCAP"), -1, No_Hagas_Activated, True)

            Sql("UPDATE CAP SET TXTCAP = 'PASADO', NRECAP = '" & New_Reg("NUMCAP") & "', ESTCAP = 'X' WHERE DOCCAP = '" & Rg("DOCCAP") & "' AND TIPCAP = '" & Rg("TIPCAP") & "' AND NUMCAP = " &
                Rg("NUMCAP"), "", False, True)

        Next

        If Not Ejecutando_Tarea Then MsgBox("Se ha convertido " & Conta_Regs & " albaranes")


    End Sub

    ''' <summary>
    ''' Moves one line (Lin) of each matching type-'0' CPC order into a type-'1' order for the same
    ''' Doc and client dated Glo_Hoy. An existing open order is reused, and one is created only when
    ''' none exists. The original header stays open.
    ''' </summary>
    Private Sub Cambia_Tipo_Linea_Pedido_Cliente_01(ByVal Doc As String, ByVal Tip As String, ByVal Num As String, ByVal Lin As String)

        Dim Mi_Sql As String
        Dim rs As DataSet
        Dim rs1 As DataSet

        Dim New_Reg As DataRow
        Dim Rg As DataRow

        Dim Conta_Regs As Integer
        Dim Nue_Lin As Integer

        Dim Mi_Where As String
        Dim Where_Dat As String
        Dim Where_Buc As String
        Dim No_Actualizo As Boolean

        Dim I As Integer


        Conta_Regs = 0
        Nue_Lin = 0
        Mi_Where = ""


        If Not NADA(Doc, False) Or Not NADA(Tip, False) Or Not NADA(Num, False) Then Mi_Where = Mi_Where & Construct(Doc, "DOCCPC", "A", False) & Construct(Tip, "TIPCPC", "A", False) & Construct(Num, "NUMCPC", "N", False)


        ' Without any of Doc, Tip or Num, nothing is processed at all.
        If Mi_Where <> "" Then
            Mi_Sql = "SELECT * FROM CPC WHERE ESTCPC <> 'X' AND TIPCPC = '0' " & Mi_Where

            rs = Datos.Sel(Mi_Sql, "", "", False, False, "", "", False)

            For Each Rg In rs.Tables(0).Rows

                Conta_Regs = Conta_Regs + 1

                rs1 = Sel("SELECT * FROM CPC WHERE DOCCPC = '" & Replace(Doc, "'", "''") & "' AND TIPCPC = '1' AND CLICPC = " & Rg("CLICPC") & " AND FECCPC = '" & Glo_Hoy & "' AND ESTCPC <> 'X'", "", "", False, False, "", "", False)

                If rs1.Tables(0).Rows.Count > 0 Then
                    New_Reg = rs1.Tables(0).Rows(0)
                Else
                    New_Reg = New_row("CPC")

                    For I = 0 To New_Reg.Table.Columns.Count - 1
                        New_Reg.Item(I) = Rg.Item(I)
                    Next

                    ' A newly created order takes today's date and time and counter 11's number;
                    ' all other fields are copied from the source order.
                    New_Reg("FECCPC") = Glo_Hoy
                    New_Reg("HORCPC") = Hora()
                    New_Reg("TIPCPC") = "1"
                    New_Reg("NUMCPC") = Contador_Acu(No_Actualizo, "", "G", 11, "", "", "", "", "", "", "")

                    Get_Cli(No_Actualizo, Rg("CLICPC"), "*", False)

                    New_Reg("IVACPC") = "N"
                    New_Reg("REQCPC") = "N"

                    Datos.Graba("CPC", New_Reg, "A", "", False, "", "", "", "", "")

                End If

                Nue_Lin = CInt(Valor(Sel("SELECT 10+ISNULL(MAX(LINDPC),0) FROM DPC WHERE DOCDPC = '" & Rg("DOCCPC") & "' AND TIPDPC = '1' AND CDCDPC = " & New_Reg("NUMCPC"), "", "", False, False, "", "", False).Tables(0).Rows(0).Item(0)))

                ' Only the line whose LINDPC equals Lin moves, and its TEXDPC gets the source
                ' order number put in front.
                Sql("UPDATE DPC SET TIPDPC = '1', CDCDPC = " & New_Reg("NUMCPC") & ", LINDPC = " & Nue_Lin & ", TEXDPC = '" & Rg("NUMCPC") & "' + ISNULL(TEXDPC,'') WHERE DOCDPC = '" & Rg("DOCCPC") &
                        "' AND TIPDPC = '" & Rg("TIPCPC") & "' AND CDCDPC = " & Rg("NUMCPC") &
                        " AND LINDPC = " & CInt(Valor(Lin)),
                    "", False, True)

                Actualiza_Totales_Doc("E", Rg("DOCCPC"), Rg("TIPCPC"), Rg("NUMCPC"), -1, No_Hagas_Activated, True)

                Actualiza_Totales_Doc("E", New_Reg("DOCCPC"), New_Reg("TIPCPC"), New_Reg("NUMCPC"), -1, No_Hagas_Activated, True)

            Next

        End If

    End Sub



End Class
