' Stand-in for the Epelsa scale ActiveX (AxEpelOcx.AxEpel with its EpelOcx structures; the imports
' Interop.EpelOcx), which can't be had here. Only the types and members that src/ calls (Epelsa*.vb).
'
' A scale is a folder: <PRINEREX_EPELSA>/<host>_<port>, for the "host:port" given to Configure
' (PRINEREX_EPELSA is an environment variable; a scale whose folder does not exist is not found, result 7).
' What is sent to the scale is kept there, one record per line ("key<TAB>Field=value<TAB>..."):
' ARTICULOS.TXT (Send_FullItem, Erase_Item), PRECIOS_TRAMOS.TXT, CABECERAS.TXT, FICHAS.TXT, PAISES.TXT,
' VENDEDORES.TXT and CLIENTES.TXT.
' The tickets the scale has sold are put there by a run or a test, in TICKETS_<series>.TXT, two lines per
' ticket, fields separated by commas:
'   header: Type,NTicket,Section,Vendor,Client,Machine,NLines,Positive,Amount,Hour(HHMMSS),Date(DDMMYY),
'           Cancelled,P1,P2,Task,TipoPago
'   lines:  ten fields per ticket line: Amount,Number,Item_Code,Item_Price,Item_Pes,Positive,Weighted,
'           Cancelled,BovineCard,Discount
' Query_All_Tickets_Struct hands them on in that form; Query_All_Tickets in the scale's fixed-column form
' (C and L lines, see Linea_C and Linea_L). Erase_Totals empties them.
Imports System.Collections.Generic
Imports System.IO
Imports System.Reflection

Namespace Global.AxEpelOcx
    Public Class AxEpel
        Inherits System.Windows.Forms.Control

        Private Const OK As Integer = 0
        Private Const NO_HAY_DATOS As Integer = 4
        Private Const NO_ENCONTRADA As Integer = 7
        Private Const SIN_RESPUESTA As Integer = 1000
        Private Const NO_CONFIGURADO As Integer = 1004
        Private Const SIN_CARPETA As Integer = 1100

        ''' <summary>The folder of the configured scale; Nothing until Configure finds it.</summary>
        Private Balanza As String

        Public Event TicketReceived As __Epel_TicketReceivedEventHandler

        ''' <summary>Connects to the scale at "host:port": 0, or 7 when there is no scale there.</summary>
        Public Function Configure(ByVal a As Integer, ByVal b As Integer, ByVal host As String) As Integer
            Balanza = Nothing
            Dim Raiz As String = Environment.GetEnvironmentVariable("PRINEREX_EPELSA")
            If String.IsNullOrEmpty(Raiz) Then Return NO_ENCONTRADA
            Dim Nombre As String = If(host, "").Trim().Replace(":"c, "_"c)
            For Each C As Char In Path.GetInvalidFileNameChars()
                Nombre = Nombre.Replace(C, "_"c)
            Next
            Dim Carpeta As String = Path.Combine(Raiz, Nombre)
            If Nombre = "" OrElse Not Directory.Exists(Carpeta) Then Return NO_ENCONTRADA
            Balanza = Carpeta
            Return OK
        End Function

        Public Function AllowHostName(ByVal v As Integer) As Integer
            Return OK
        End Function

        ''' <summary>Non-zero while the configured scale answers; 0 when there is none.</summary>
        Public Function Get_Status() As Integer
            Return If(Presente(), 1, 0)
        End Function

        Public Sub Reset()
            Balanza = Nothing
        End Sub

        Public Function ScaleVersion(ByVal a As Integer) As Integer
            Return If(Presente(), OK, NO_CONFIGURADO)
        End Function

        Public Function Send_FullItem(ByRef item As Global.EpelOcx.Epel_FullItem) As Integer
            Return Guarda("ARTICULOS.TXT", CStr(item.Code), item)
        End Function

        Public Function Send_Price_Trm(ByRef p As Global.EpelOcx.Epel_Price_Trm) As Integer
            Return Guarda("PRECIOS_TRAMOS.TXT", CStr(p.Code), p)
        End Function

        Public Function Send_HeadingLegend(ByRef h As Global.EpelOcx.Epel_HeadingLegend) As Integer
            Return Guarda("CABECERAS.TXT", h.Mode & "-" & h.Number, h)
        End Function

        Public Function Send_Card(ByRef card As Global.EpelOcx.Epel_Card) As Integer
            Return Guarda("FICHAS.TXT", CStr(card.Number), card)
        End Function

        Public Function Send_Country(ByVal code As Integer, ByVal name As String, ByVal n As Integer) As Integer
            Return Guarda("PAISES.TXT", CStr(code), New With {.Code = code, .Name = name})
        End Function

        Public Function Send_Vendor(ByVal code As Integer, ByVal name As String, ByVal a As Integer, ByVal b As Integer,
                                    ByVal c As Integer, ByVal d As Integer) As Integer
            Return Guarda("VENDEDORES.TXT", CStr(code), New With {.Code = code, .Name = name, .Section = a, .Machine = b})
        End Function

        Public Function Send_Client(ByVal code As Integer, ByVal name As String, ByVal rzs As String, ByVal dir As String,
                                    ByVal pob As String, ByVal s As String, ByVal n As Integer) As Integer
            Return Guarda("CLIENTES.TXT", CStr(code), New With {.Code = code, .Name = name, .Company = rzs, .Address = dir, .Town = pob})
        End Function

        Public Function Erase_Item(ByVal a As Integer, ByVal code As Integer) As Integer
            If Not Presente() Then Return NO_CONFIGURADO
            Dim Registros As Dictionary(Of String, String) = Lee("ARTICULOS.TXT")
            Registros.Remove(CStr(code))
            Escribe("ARTICULOS.TXT", Registros)
            Return OK
        End Function

        ''' <summary>
        ''' The item as the scale holds it, in fixed columns: code (6), PLU (6), price (7), text (25);
        ''' "" when the scale has no such item.
        ''' </summary>
        Public Function Query_Item_GA(ByVal code As Integer, ByVal b As Integer) As String
            If Not Presente() Then Return ""
            Dim Registro As String = Nothing
            If Not Lee("ARTICULOS.TXT").TryGetValue(CStr(code), Registro) Then Return ""
            Dim Campos As Dictionary(Of String, String) = Campos_De(Registro)
            Return Cifras(code, 6) & Cifras(Campos("Plu"), 6) & Cifras(Campos("Price"), 7) & Campos("Text").PadRight(25).Substring(0, 25)
        End Function

        ''' <summary>The tickets of a series, in the scale's fixed-column form (C and L lines).</summary>
        Public Function Query_All_Tickets(ByVal serie As Integer, ByVal b As Integer, ByVal file As String) As Integer
            Return Entrega_Tickets(serie, file, True)
        End Function

        ''' <summary>The tickets of a series, as comma-separated structure fields.</summary>
        Public Function Query_All_Tickets_Struct(ByVal nSerie As Integer, ByVal file As String) As Integer
            Return Entrega_Tickets(nSerie, file, False)
        End Function

        ''' <summary>Clears the scale's sales: its ticket series are emptied.</summary>
        Public Function Erase_Totals(ByVal a As Integer) As Integer
            If Not Presente() Then Return NO_CONFIGURADO
            For Each Fichero As String In Directory.GetFiles(Balanza, "TICKETS_*.TXT")
                File.Delete(Fichero)
            Next
            Return OK
        End Function

        ' -----------------------------------------------------------------------------------------

        Private Function Presente() As Boolean
            Return Balanza IsNot Nothing AndAlso Directory.Exists(Balanza)
        End Function

        ''' <summary>
        ''' Writes the series' tickets to the file (created even when there are none) and raises
        ''' TicketReceived for each; 0, 4 when the series is empty, 1100 when the file's folder is missing.
        ''' </summary>
        Private Function Entrega_Tickets(ByVal Serie As Integer, ByVal Fichero As String, ByVal Columnas As Boolean) As Integer
            If Balanza Is Nothing Then Return NO_CONFIGURADO
            If Not Directory.Exists(Balanza) Then Return SIN_RESPUESTA
            ' The program names the file with "\" between folders, also where that is not the separator.
            Fichero = Fichero.Replace("\"c, Path.DirectorySeparatorChar)
            Dim Carpeta As String = Path.GetDirectoryName(Path.GetFullPath(Fichero))
            If Not Directory.Exists(Carpeta) Then Return SIN_CARPETA
            Dim Origen As String = Path.Combine(Balanza, "TICKETS_" & Serie & ".TXT")
            Dim Lineas As New List(Of String)
            If File.Exists(Origen) Then
                For Each Linea As String In File.ReadAllLines(Origen)
                    If Linea.Trim() <> "" OrElse Lineas.Count Mod 2 = 1 Then Lineas.Add(Linea)
                Next
            End If
            Dim Salida As New List(Of String)
            For I As Integer = 0 To Lineas.Count - 1 Step 2
                Dim Cabecera() As String = Lineas(I).Split(","c)
                Dim Detalle() As String = If(I + 1 < Lineas.Count, Lineas(I + 1), "").Split(","c)
                If Columnas Then
                    Salida.Add(Linea_C(Cabecera))
                    For L As Integer = 0 To CInt(Cabecera(6)) - 1
                        Salida.Add(Linea_L(Detalle, L * 10))
                    Next
                Else
                    Salida.Add(Lineas(I))
                    Salida.Add(If(I + 1 < Lineas.Count, Lineas(I + 1), ""))
                End If
                RaiseEvent TicketReceived(Me, New __Epel_TicketReceivedEvent With {.nTicket = CInt(Cabecera(1))})
            Next
            File.WriteAllLines(Fichero, Salida)
            Return If(Salida.Count = 0, NO_HAY_DATOS, OK)
        End Function

        ''' <summary>
        ''' Header in fixed columns: 1 "C", 2 type, 3-7 ticket, 8-9 section, 10-11 machine, 12-15 vendor,
        ''' 16-20 client, 21-26 date DDMMYY, 27-32 hour HHMMSS, 33-36 lines, 37 cancelled, 38 positive,
        ''' 39-47 amount, 48-56 P1, 57-65 P2, 66 payment type, 67- task.
        ''' </summary>
        Private Function Linea_C(ByVal F() As String) As String
            Return "C" & Cifras(F(0), 1) & Cifras(F(1), 5) & Cifras(F(2), 2) & Cifras(F(5), 2) & Cifras(F(3), 4) &
                   Cifras(F(4), 5) & Cifras(F(10), 6) & Cifras(F(9), 6) & Cifras(F(6), 4) & Cifras(F(11), 1) &
                   Cifras(F(7), 1) & Cifras(F(8), 9) & Cifras(F(12), 9) & Cifras(F(13), 9) & (Campo(F, 15) & " ").Substring(0, 1) &
                   Campo(F, 14)
        End Function

        ''' <summary>
        ''' Line in fixed columns: 1 "L", 2-5 number, 6 positive, 7 cancelled, 8-13 item, 14-20 price,
        ''' 21 weighed, 22-30 weight or units, 31-39 amount, 40-44 animal card, 45-49 discount.
        ''' </summary>
        Private Function Linea_L(ByVal F() As String, ByVal Base As Integer) As String
            Return "L" & Cifras(Campo(F, Base + 1), 4) & Cifras(Campo(F, Base + 5), 1) & Cifras(Campo(F, Base + 7), 1) &
                   Cifras(Campo(F, Base + 2), 6) & Cifras(Campo(F, Base + 3), 7) & Cifras(Campo(F, Base + 6), 1) &
                   Cifras(Campo(F, Base + 4), 9) & Cifras(Campo(F, Base), 9) & Cifras(Campo(F, Base + 8), 5) &
                   Cifras(Campo(F, Base + 9), 5)
        End Function

        Private Shared Function Campo(ByVal F() As String, ByVal I As Integer) As String
            Return If(I < F.Length, F(I).Trim(), "")
        End Function

        ''' <summary>A whole number in N zero-padded columns ("-" first when negative).</summary>
        Private Shared Function Cifras(ByVal Valor As Object, ByVal N As Integer) As String
            Dim Numero As Long = 0
            Long.TryParse(CStr(Valor).Trim(), Numero)
            If Numero < 0 Then Return "-" & Math.Abs(Numero).ToString().PadLeft(N - 1, "0"c)
            Return Numero.ToString().PadLeft(N, "0"c)
        End Function

        Private Function Guarda(ByVal Fichero As String, ByVal Clave As String, ByVal Registro As Object) As Integer
            If Not Presente() Then Return NO_CONFIGURADO
            Dim Partes As New List(Of String) From {Clave}
            Dim Miembros As New List(Of KeyValuePair(Of String, Object))
            For Each F As FieldInfo In Registro.GetType().GetFields(BindingFlags.Public Or BindingFlags.Instance)
                Miembros.Add(New KeyValuePair(Of String, Object)(F.Name, F.GetValue(Registro)))
            Next
            For Each P As PropertyInfo In Registro.GetType().GetProperties(BindingFlags.Public Or BindingFlags.Instance)
                Miembros.Add(New KeyValuePair(Of String, Object)(P.Name, P.GetValue(Registro)))
            Next
            For Each M As KeyValuePair(Of String, Object) In Miembros
                Dim Valor As String
                If TypeOf M.Value Is String() Then
                    Valor = String.Join("|", CType(M.Value, String()))
                Else
                    Valor = If(M.Value Is Nothing, "", M.Value.ToString())
                End If
                Partes.Add(M.Key & "=" & Valor.Replace(vbTab, " ").Replace(vbCr, " ").Replace(vbLf, " "))
            Next
            Dim Registros As Dictionary(Of String, String) = Lee(Fichero)
            Registros(Clave) = String.Join(vbTab, Partes)
            Escribe(Fichero, Registros)
            Return OK
        End Function

        Private Function Lee(ByVal Fichero As String) As Dictionary(Of String, String)
            Dim Registros As New Dictionary(Of String, String)
            Dim Camino As String = Path.Combine(Balanza, Fichero)
            If File.Exists(Camino) Then
                For Each Linea As String In File.ReadAllLines(Camino)
                    If Linea <> "" Then Registros(Linea.Split(ControlChars.Tab)(0)) = Linea
                Next
            End If
            Return Registros
        End Function

        Private Sub Escribe(ByVal Fichero As String, ByVal Registros As Dictionary(Of String, String))
            File.WriteAllLines(Path.Combine(Balanza, Fichero), Registros.Values)
        End Sub

        Private Shared Function Campos_De(ByVal Registro As String) As Dictionary(Of String, String)
            Dim Campos As New Dictionary(Of String, String)
            For Each Parte As String In Registro.Split(ControlChars.Tab)
                Dim I As Integer = Parte.IndexOf("="c)
                If I > 0 Then Campos(Parte.Substring(0, I)) = Parte.Substring(I + 1)
            Next
            Return Campos
        End Function
    End Class

    Public Delegate Sub __Epel_TicketReceivedEventHandler(sender As Object, e As __Epel_TicketReceivedEvent)
    Public Class __Epel_TicketReceivedEvent
        Inherits System.EventArgs
        Public nTicket As Integer
    End Class
End Namespace

Namespace Global.EpelOcx
    Public Structure Epel_FullItem
        Dim Code As Integer
        Dim Desc() As String
        Dim EAN13 As String
        Dim Family As Integer
        Dim Plu As Integer
        Dim Price As Integer
        Dim Sec As Integer
        Dim Text As String
        Dim subsec As Integer
        Dim vat As Integer
        Dim weight As Integer
    End Structure
    Public Structure Epel_Price_Trm
        Dim Code As Integer
        Dim Price1 As Integer
        Dim Price2 As Integer
        Dim Weight1 As Integer
        Dim Weight2 As Integer
        Dim lErase As Integer
    End Structure
    Public Structure Epel_HeadingLegend
        Dim Mode As Integer
        Dim Number As Integer
        Dim FHeading1 As Integer
        Dim FHeading2 As Integer
        Dim FHeading3 As Integer
        Dim FHeading4 As Integer
        Dim FHeading5 As Integer
        Dim Heading1 As String
        Dim Heading2 As String
        Dim Heading3 As String
        Dim Heading4 As String
        Dim Heading5 As String
        Dim FLegend1 As Integer
        Dim FLegend2 As Integer
        Dim FLegend3 As Integer
        Dim FLegend4 As Integer
        Dim FLegend5 As Integer
        Dim Legend1 As String
        Dim Legend2 As String
        Dim Legend3 As String
        Dim Legend4 As String
        Dim Legend5 As String
    End Structure
    Public Structure Epel_Card
        Dim Number As Integer
        Dim Identifier As String
        Dim BirthCode As String
        Dim BreedingCode As String
        Dim SlaughterCode As String
        Dim ButcheringCode As String
        Dim ProductionCode As String
        Dim SlaughterReg As String
        Dim ButcheringReg As String
        Dim Category As String
        Dim Race As String
        Dim SlaughterDate As String
        Dim Age As String
        Dim Sex As String
        Dim FreeText As String
        Dim BirthDate As String
        Dim ButcheringDate As String
        Dim SetNumber As String
        Dim weight As Integer
    End Structure
    ''' <summary>A ticket header as the scale hands it over (Epelsa.Recoger_Tickets.vb fills one per ticket read).</summary>
    Public Structure Epel_CabTick
        Dim Type As Integer
        Dim NTicket As Integer
        Dim Section As Integer
        Dim Vendor As Integer
        Dim Client As Integer
        Dim Machine As Integer
        Dim nLines As Integer
        Dim Positive As Integer
        Dim Amount As Integer
        Dim Hour As String
        Dim [date] As String
        Dim Cancelled As Integer
        Dim P1 As Integer
        Dim P2 As Integer
        Dim Task As String
        Dim tipoPago As String
    End Structure
End Namespace

