Imports CrystalDecisions.CrystalReports.Engine
Imports System.Data.OleDb
Imports System.Math
Imports Prinerex.Comun_Publico
Imports Prinerex.Datos

Partial Public Class FR_MANT
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Expands each line of Wds into its materials from the DES breakdown and appends one row per
    ''' material to the first table of Wlis. That table must already have the L68 columns, and Wds
    ''' rows need the CLICPC, DPC and stock fields returned by Lineas_DPC_Fabricacion.
    ''' </summary>
    Public Sub Necesidades_Cpc_Recursiva(Wds As DataSet, MatIni As String, MatFin As String, ByRef Wlis As DataSet)
        Dim I As DataRow
        Dim Wdr As DataRow
        Dim J As DataRow
        Dim Wds_Mat As DataSet
        Dim Wds2 As DataSet
        Dim Wlin As Double
        Dim Wkot As Double
        For Each I In Wds.Tables(0).Rows
            QuitarNulos(I)
            '-2 podemos mirar si hay escandallo para las materias primas
            If InStr(Accesos_Varios, "CLICES") = 0 Then
                ' CES is queried once. The result is cached in Accesos_Varios as CLICES=S or
                ' CLICES=N, so later rows and recursive calls skip the query.
                Dim Wds_Es As DataSet = Sel("SELECT TOP 1 CLICES FROM CES WHERE CLICES <> 0")
                If Wds_Es.Tables(0).Rows.Count = 0 Then
                    Accesos_Varios += "|CLICES=N"
                Else
                    Accesos_Varios += "|CLICES=S"
                End If
            End If
            If InStr(Accesos_Varios, "CLICES=S") > 0 Then
                ' The customer's own breakdown is tried first. The general one (CLIDES = 0) is
                ' used only when the customer's returns no materials in the range.
                Wds_Mat = Sel("SELECT DES.*, ENTART-SALART AS EXIS, DBO.FN_PESO(MATDES,0) AS PESO FROM DES " &
                              " INNER JOIN ART ON MATDES = CODART WHERE CLIDES = " & I("CLICPC") & " AND ARTDES = '" & Replace(I("CODDPC").ToString, "'", "''") & "'" & Construct(MatIni & ":" & MatFin, "MATDES", "A"))
                If Wds_Mat.Tables(0).Rows.Count = 0 Then
                    Wds_Mat = Sel("SELECT DES.*, ENTART-SALART AS EXIS, DBO.FN_PESO(MATDES,0) AS PESO FROM DES " &
                                  " INNER JOIN ART ON MATDES = CODART WHERE CLIDES = 0 AND ARTDES = '" & Replace(I("CODDPC").ToString, "'", "''") & "'" & Construct(MatIni & ":" & MatFin, "MATDES", "A"))
                End If
            Else
                ' Without customer-specific breakdowns, DES is read with no customer filter.
                Wds_Mat = Sel("SELECT DES.*, ENTART-SALART AS EXIS, DBO.FN_PESO(MATDES,0) AS PESO FROM DES " &
                                      " INNER JOIN ART ON MATDES = CODART WHERE ARTDES = '" & Replace(I("CODDPC").ToString, "'", "''") & "'" & Construct(MatIni & ":" & MatFin, "MATDES", "A"))

            End If
            If Wds_Mat.Tables(0).Rows.Count > 0 Then
                Wlin = 0

                ' Lines with KOUDPC = "K" work in weight, and all others in units.
                If I("KOUDPC") = "K" Then
                    Wlin = I("PESDPC")
                Else
                    Wlin = I("CANDPC")
                End If
                If Empresa("DRARETO") Then
                    If Mid(I("CODDPC"), 1, 2) = "01" Then
                        ' Wlin cancels out here, so the result is PSCART + PSPART + CANFABDPC -
                        ' STOCK. For example, 10 + 5 + 2 - 4 gives 13.
                        Wlin = Wlin - I("STOCK") + (I("PSCART") - Wlin) + I("PSPART") + I("CANFABDPC")
                        Wlin = F_Redon(Wlin)
                    End If
                End If
                ' A zero or negative need adds no material rows for this line.
                If Wlin > 0 Then
                    For Each J In Wds_Mat.Tables(0).Rows
                        Wdr = Wlis.Tables(0).NewRow
                        With Wdr
                            .Item("DOCL68") = I("DOCDPC")
                            .Item("TIPL68") = I("TIPDPC")
                            .Item("CDCL68") = I("CDCDPC")
                            .Item("LINL68") = I("LINDPC")
                            .Item("ARTL68") = I("CODDPC")
                            .Item("CANPEDL68") = Wlin
                            .Item("MATL68") = J("MATDES")
                            ' Breakdown weight is used only on weight lines where PESDES is
                            ' nonzero. For example, 3 with PESDES 0.5 gives 1.5.
                            If I("KOUDPC") = "K" And J("PESDES") <> 0 Then
                                .Item("CANMATL68") = Wlin * J("PESDES")
                                If Empresa("DRARETO") Then .Item("CANMATL68") = .Item("CANMATL68") - J("PESO")
                            Else
                                .Item("CANMATL68") = Wlin * J("CANDES")
                                ' With GALLATIA, a breakdown that has only a weight uses it, so
                                ' the need is not left at zero.
                                If Empresa("GALLATIA") AndAlso (J("CANDES") = 0 And J("PESDES") <> 0) Then
                                    .Item("CANMATL68") = Wlin * J("PESDES")
                                End If
                                If Empresa("DRARETO") Then
                                    ' The stock of a material that has its own breakdown is taken
                                    ' off its need.
                                    If Tiene_Escandallo(J("MATDES")) Then
                                        .Item("CANMATL68") = .Item("CANMATL68") - J("EXIS")
                                    End If
                                End If
                            End If
                            If Empresa("DRARETO") Then
                                If Valor(J("DIYDES")) = 28 Then .Item("CANMATL68") = .Item("CANMATL68") * Valor(Par("DIGAPAR2"))
                                .Item("CANMATL68") = F_Redon(.Item("CANMATL68"))
                            End If
                            QuitarNulos(Wdr)
                            ' The row is added before recursing, so a material appears ahead of
                            ' its own components.
                            Wlis.Tables(0).Rows.Add(Wdr)
                            'Y Ahora si la Matera Prima Tiene Escandallo la obtenemos del escandallo

                            If Empresa("DRARETO") AndAlso Tiene_Escandallo(.Item("MATL68")) Then
                                ' The next level's CANFABDPC is this line's value scaled by
                                ' parameter DIGAPAR1, then rounded.
                                Wkot = I("CANFABDPC") * Valor(Par("DIGAPAR1"))
                                Wkot = F_Redon(Wkot)
                                ' Builds a one-row dataset shaped like a sales line, with the
                                ' material as article and its computed need as quantity. It keeps
                                ' the parent document keys, so the components are listed under the
                                ' same order line. PESDPC is copied from the parent, so weight
                                ' lines at the next level start from that value.
                                Wds2 = Sel("SELECT " & I("CLICPC") & " AS CLICPC , '" & Replace(I("DOCDPC").ToString, "'", "''") & "' AS DOCDPC,'" & Replace(I("TIPDPC").ToString, "'", "''") & "' AS TIPDPC, " & I("CDCDPC") & " AS CDCDPC, " & I("LINDPC") & " AS LINDPC,'" & Replace(.Item("MATL68").ToString, "'", "''") & "' AS CODDPC,'" & Replace(I("KOUDPC").ToString, "'", "''") & "' AS KOUDPC," & Valor_Update(.Item("CANMATL68")) & " AS CANDPC," & Valor_Update(I("PESDPC")) & " AS PESDPC," & Valor_Update(Wkot) & " AS CANFABDPC, ENTART-SALART AS STOCK, PSCART, PSPART FROM ART WHERE CODART = '" & Replace(.Item("MATL68").ToString, "'", "''") & "'")
                                ' Recursion ends at materials that have no breakdown rows in the
                                ' material range.
                                Necesidades_Cpc_Recursiva(Wds2, MatIni, MatFin, Wlis)
                            End If
                        End With
                    Next
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Builds and runs the query for sales lines still pending production. The filter string is
    ''' assembled first and used in both halves of the union.
    ''' </summary>
    Public Function Lineas_DPC_Fabricacion(ByVal FecIni As String, ByVal FecFin As String, ByVal CliIni As String, ByVal CliFin As String, ByVal DieIni As String, ByVal DieFin As String, ByVal ArtIni As String, ByVal ArtFin As String, ByVal PriCli As String, ByVal FamIni As String, ByVal FamFin As String, ByVal FeeIni As String, ByVal FeeFin As String, ByVal SoloArtConEscandallo As String, ByVal AgeIni As String, ByVal AgeFin As String, ByVal TipCliIni As String, ByVal TipCliFin As String, ByVal NumIni As String, ByVal NumFin As String) As DataSet
        Dim Slec As String
        Dim Wwer As String
        Dim Whav As String
        Slec = ""
        ' Only lines with an empty LOTDPC are taken. Each Construct call appends a further AND
        ' condition.
        Slec += " AND LOTDPC = '' "
        Slec += Construct(FecIni & ":" & FecFin, "FECCPC", "F")

        ' The FEECPC, TIPCLI and NUMCPC ranges apply only when both bounds are given. The family
        ' range applies when either bound is given.
        If Not Nada(FeeIni) And Not Nada(FeeFin) Then
            Slec += Construct(FeeIni & ":" & FeeFin, "FEECPC", "F")
        End If

        Slec += Construct(CliIni & ":" & CliFin, "CLICPC", "N")
        Slec += Construct(DieIni & ":" & DieFin, "DIECPC", "N")
        Slec += Construct(ArtIni & ":" & ArtFin, "CODDPC", "A")
        Slec += Construct(AgeIni & ":" & AgeFin, "AGECPC", "N")

        If Not Nada(TipCliIni) And Not Nada(TipCliFin) Then
            Slec += Construct(TipCliIni & ":" & TipCliFin, "TIPCLI", "A")
        End If

        If Not Nada(NumIni) And Not Nada(NumFin) Then
            Slec += Construct(NumIni & ":" & NumFin, "NUMCPC", "A")
        End If

        If Not Nada(PriCli) Then
            Slec += Construct(Condicion_Pipes(PriCli), "PRICLI", "A")
        End If

        ' Writes to CLI before querying. Null or out-of-range priorities become '4', so they can
        ' match a PRICLI filter on '4'.
        Sql("UPDATE CLI SET PRICLI = '4' WHERE (PRICLI IS NULL) OR (PRICLI < '1' OR PRICLI > '4')")

        If Not Nada(FamIni) Or Not Nada(FamFin) Then Slec += Construct(FamIni & ":" & FamFin, "FAMART", "N")

        If Not Empresa("NORDEDEX") And Not Empresa("RENRARIX") Then
            ' Unless NORDEDEX or RENRARIX is set, empty FEECPC values on orders not marked 'X' are
            ' filled from FECCPC, so the FEECPC range can match them.
            Sql("UPDATE CPC SET FEECPC = FECCPC WHERE ( FEECPC IS NULL) AND ESTCPC <> 'X'")
        End If

        If SoloArtConEscandallo = "S" Then
            ' The breakdown is looked up by CESART when it is set, and otherwise by the line's own
            ' article.
            Wwer = " INNER JOIN CES ON CASE WHEN ISNULL(CESART,'') = '' THEN CODDPC ELSE CESART END = ARTCES "
        Else
            Wwer = ""
        End If

        ' The first half takes articles without AGRSNART = 'S' and applies the breakdown join. The
        ' second half takes grouped articles, or lines tied to a group through LINRELDPC, without
        ' that join. Both halves drop blocked customers, orders marked 'X', lines already linked
        ' through DF1CDPC, and articles without INVART = 'S'. Unit lines stay only while CA1DPC
        ' differs from CANDPC, and weight lines only while PE1DPC differs from PESDPC. PESO falls
        ' back to PESART times CANDPC when the line weight is zero.
        Whav = "SELECT * FROM " &
            "(" &
                "SELECT DPC.*, ENTART-SALART AS STOCK, PSCART, PSPART, CLICPC, FECCPC, FEECPC, NOMCLI, " &
                    "CASE WHEN PESDPC <> 0 THEN PESDPC ELSE PESART*CANDPC END AS PESO, VOLART*CANDPC AS VOLUMEN FROM DPC " &
                "INNER JOIN CPC ON DOCDPC = DOCCPC AND TIPDPC = TIPCPC AND CDCDPC = NUMCPC INNER JOIN ART ON CODDPC = CODART " &
                "INNER JOIN CLI ON CLICPC = CODCLI " & Wwer & " WHERE ISNULL(AGRSNART,'N') <> 'S' AND ISNULL(BLQCLI,'') <> 'S' AND " &
                    "ESTCPC <> 'X' AND ISNULL(DF1CDPC,0) = 0 " & Slec & " AND INVART = 'S' AND ((CA1DPC <> CANDPC AND KOUDPC = 'U') OR (PE1DPC <> PESDPC AND KOUDPC = 'K')) " &
            ") X UNION ALL" &
            "(" &
                     "SELECT DPC.*, ENTART-SALART AS STOCK, PSCART, PSPART, CLICPC, FECCPC, FEECPC, NOMCLI, " &
                    "CASE WHEN PESDPC <> 0 THEN PESDPC ELSE PESART*CANDPC END AS PESO, VOLART*CANDPC AS VOLUMEN FROM DPC " &
                "INNER JOIN CPC ON DOCDPC = DOCCPC AND TIPDPC = TIPCPC AND CDCDPC = NUMCPC INNER JOIN ART ON CODDPC = CODART " &
                "INNER JOIN CLI ON CLICPC = CODCLI WHERE ( ISNULL(AGRSNART,'N') = 'S' OR " &
                    "ISNULL(LINRELDPC,0) <> 0 ) AND ISNULL(BLQCLI,'') <> 'S' AND " &
                    "ESTCPC <> 'X' AND ISNULL(DF1CDPC,0) = 0 " & Slec & " AND INVART = 'S' AND ((CA1DPC <> CANDPC AND KOUDPC = 'U') OR (PE1DPC <> PESDPC AND KOUDPC = 'K')) " &
            ")"

        Return Sel(Whav)
    End Function

End Class
