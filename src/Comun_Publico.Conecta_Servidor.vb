' Points Crystal Reports documents at the SQL Server connection held in the module's globals and
' rebinds their table locations to the configured catalog. Conecta_Servidor applies Glo_Dns,
' Glo_Catalogo, Glo_SqlUser and Glo_SqlPass to each table of the main report, and of each
' subreport found in its sections, for which Tabla_Es_Xml returns False. It then rewrites those
' tables' locations, optionally swapping in views from the pair list that Get_Campos returns for
' View_Change. Password_Access walks the same main and subreport tables but applies only a
' password. Both change the passed report in place.
Imports Prinerex.SqlConexion
Imports System.Security.Cryptography
Imports System.Net.Mail
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports Gma.QrCodeNet.Encoding
Imports CrystalDecisions

Partial Module Comun_Publico


    Public Sub Conecta_Servidor(ByRef Report As CrystalDecisions.CrystalReports.Engine.ReportDocument, ByVal View_Change As String)
        Dim crTables As Tables
        Dim Reporte As ReportDocument = New ReportDocument

        Dim CrSecciones As Sections
        Dim crReportObjects As ReportObjects
        Dim crReportObject As ReportObject

        Dim InfoServidor As ConnectionInfo = New ConnectionInfo

        Dim Inversor As Short
        Dim Cambiar As Boolean
        Dim Tablas() As String

        If View_Change <> "" Then
            Tablas = Get_Campos(View_Change)
        Else
            Tablas = Get_Campos("")
        End If

        crTables = Report.Database.Tables
        ' A single ConnectionInfo instance is built once and applied to every qualifying table,
        ' subreport tables included, so all of them log on with the same server, catalog and
        ' credentials.
        InfoServidor.ServerName = Glo_Dns
        InfoServidor.DatabaseName = Glo_Catalogo
        InfoServidor.UserID = Glo_SqlUser
        InfoServidor.Password = Glo_SqlPass

        For Each myTable As Table In crTables
            If Tabla_Es_Xml(myTable.Name) = False Then
                Dim myTableLogonInfo As TableLogOnInfo = myTable.LogOnInfo
                myTableLogonInfo.ConnectionInfo = InfoServidor
                myTable.ApplyLogOnInfo(myTableLogonInfo)
    
                ' InStr returns 0 when the text is absent, so a table is relocated if its name
                ' lacks "_1" or contains "VI_". For example, "CLIENTES" and "VI_VENTAS_1" are
                ' relocated, while "CLIENTES_1" keeps its stored location but still gets the logon
                ' info above.
                If (InStr(myTable.Name, "_1")) = 0 Or InStr(myTable.Name, "VI_") <> 0 Then '//buscar la vista en 
                    ' Cambiar is reset for each table so that a view match on an earlier table
                    ' does not suppress the default relocation of this one.
                    Cambiar = False
                    If View_Change <> "" Then ' //si se cambio la vista y es de empresa la tabla
                        ' Tablas is read as pairs starting at index 1: Tablas(i) is text searched
                        ' for in the current location, and Tablas(i+1) is the object name put in
                        ' its place. With UBound 4, the pairs are (1,2) and (3,4). The loop does
                        ' not stop at a match, so a later matching pair overwrites an earlier one.
                        For Inversor = 1 To UBound(Tablas) Step 2
                            If InStr(myTable.Location, Tablas(Inversor)) > 0 Then
                                myTable.Location = Glo_Catalogo & ".dbo." & Tablas((Inversor + 1))
                                Cambiar = True ' //si cambio la vista no intentar cambiar la tabla
                            End If
                        Next
                    End If
                    ' Without a view substitution, the location is the table's own name qualified
                    ' by the configured catalog and the dbo schema, e.g. Catalog.dbo.CLIENTES.
                    If (Cambiar = False) Then
                        myTable.Location = Glo_Catalogo & ".dbo." & myTable.Name
                    End If
                End If
            End If
        Next

        ' Only objects placed directly in the main report's sections are checked for subreports.
        CrSecciones = Report.ReportDefinition.Sections

        For Each Seccion As Section In CrSecciones
            crReportObjects = Seccion.ReportObjects
            For Each crReportObject In crReportObjects
                If crReportObject.Kind = ReportObjectKind.SubreportObject Then
                    Dim crSubreportObject1 As SubreportObject
                    crSubreportObject1 = CType(crReportObject, SubreportObject)

                    ' The opened subreport's tables receive the same logon and relocation rules as
                    ' the main report, using the same Tablas pairs.
                    Reporte = crSubreportObject1.OpenSubreport(crSubreportObject1.SubreportName)

                    crTables = Reporte.Database.Tables

                    For Each tabla As Table In crTables
                        If Tabla_Es_Xml(tabla.Name) = False Then
                            Dim myTableLogonInfo As TableLogOnInfo = tabla.LogOnInfo
                            myTableLogonInfo.ConnectionInfo = InfoServidor
                            tabla.ApplyLogOnInfo(myTableLogonInfo)
                            If (InStr(tabla.Name, "_1")) = 0 Or InStr(tabla.Name, "VI_") <> 0 Then
                                ' The reset has the same purpose here, because Cambiar is shared
                                ' across every table of every subreport.
                                Cambiar = False
                                If View_Change <> "" Then 'si se cambio la vista y es de empresa
                                    For Inversor = 1 To UBound(Tablas) Step 2
                                        If InStr(tabla.Location, Tablas(Inversor)) > 0 Then
                                            tabla.Location = Glo_Catalogo & ".dbo." & Tablas((Inversor + 1))
                                            Cambiar = True 'si cambio la vista no intentar cambiar la tabla
                                        End If
                                    Next
                                End If
                                If (Cambiar = False) Then
                                    tabla.Location = Glo_Catalogo & ".dbo." & tabla.Name
                                End If
                            End If
                        End If
                    Next

                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' Replaces each table's connection info with one that carries only Password_Braletro. It
    ''' changes Report in place and returns it.
    ''' </summary>
    Public Function Password_Access(ByVal Report As CrystalDecisions.CrystalReports.Engine.ReportDocument) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim crTables As Tables
        Dim Reporte As ReportDocument = New ReportDocument

        Dim CrSecciones As Sections
        Dim crReportObjects As ReportObjects
        Dim crReportObject As ReportObject

        Dim InfoServidor As ConnectionInfo = New ConnectionInfo

        crTables = Report.Database.Tables
        For Each myTable As Table In crTables
            ' The ConnectionInfo here sets no server, database or user ID, only the password, and
            ' the same instance is reassigned the same value for each table.
            InfoServidor.Password = Password_Braletro
            Dim myTableLogonInfo As TableLogOnInfo = myTable.LogOnInfo
            myTableLogonInfo.ConnectionInfo = InfoServidor
            myTable.ApplyLogOnInfo(myTableLogonInfo)
        Next

        CrSecciones = Report.ReportDefinition.Sections

        For Each Seccion As Section In CrSecciones
            crReportObjects = Seccion.ReportObjects
            For Each crReportObject In crReportObjects
                If crReportObject.Kind = ReportObjectKind.SubreportObject Then
                    Dim crSubreportObject1 As SubreportObject
                    crSubreportObject1 = CType(crReportObject, SubreportObject)

                    ' Subreport tables are handled like the main report's tables, with no XML or
                    ' name filtering.
                    Reporte = crSubreportObject1.OpenSubreport(crSubreportObject1.SubreportName)

                    crTables = Reporte.Database.Tables
                    For Each myTable As Table In crTables
                        InfoServidor.Password = Password_Braletro
                        Dim myTableLogonInfo As TableLogOnInfo = myTable.LogOnInfo
                        myTableLogonInfo.ConnectionInfo = InfoServidor
                        myTable.ApplyLogOnInfo(myTableLogonInfo)
                    Next

                End If
            Next
        Next
        ' The returned object is the same document that was passed in.
        Return Report
    End Function

End Module
