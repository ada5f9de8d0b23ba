' Reads fields out of fixed-position ticket lines sent by the scale, shows progress while the
' scale control downloads tickets, and turns error codes into readable text. Each parser takes the
' same raw line and reads its own 1-based range with Mid, so the parsers are independent and can
' be called in any order. Mid returns a shorter or empty string on a short line instead of
' throwing, and the functions that do arithmetic on that text are the ones that can fail. The
' structures hold the records exchanged with the scale control: items, ticket lines, headings,
' promotions, totals, animal cards and VAT types.
Imports System.Threading
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.IO.Ports

Imports System.Drawing.Printing


Partial Class Epelsa
	Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Index into Forms that picks which screen shows ticket-download progress. The TicketReceived
    ''' handler reads it without any check, so it must point to an existing entry before tickets
    ''' start arriving.
    ''' </summary>
    Private Loc_IdPantalla As Short

    ''' <summary>
    ''' Returns the two characters at positions 8 and 9 of the ticket line.
    ''' </summary>
    Public Function Mostrador_Epelsa_All_Tickets(ByVal Linea As String) As String
        Mostrador_Epelsa_All_Tickets = Mid(Linea, 8, 2)
    End Function

    ''' <summary>
    ''' Returns four characters starting at position 8. The first two are the same ones returned by
    ''' Mostrador_Epelsa_All_Tickets, so this value is that code followed by positions 10 and 11.
    ''' </summary>
    Public Function Mostrador_Balanza_Epelsa_All_Tickets(ByVal Linea As String) As String
        Mostrador_Balanza_Epelsa_All_Tickets = Mid(Linea, 8, 4)
	End Function

    ''' <summary>
    ''' There are two numbering modes. With NumTicBal "S", the number comes from the Contador_Acu
    ''' counter call, and Base and Linea are ignored. In any other case, including lowercase "s",
    ''' Base is added to the five-digit number in the line. For example, Base 100000 and "00042"
    ''' give 100042.
    ''' </summary>
    Public Function Numero_Ticket_Epelsa_All_Tickets(ByVal Base As Integer, ByVal Linea As String, ByVal NumTicBal As String) As Integer
        Dim WIni As Boolean
        If NumTicBal = "S" Then
            Numero_Ticket_Epelsa_All_Tickets = Contador_Acu(WIni, "", "G", 2, "", "", "", "", "", "", "")
        Else
            ' The original number comes back as text. The addition converts it to a number, so a
            ' field that is not numeric raises a conversion error here.
            Numero_Ticket_Epelsa_All_Tickets = Base + Numero_Ticket_Epelsa_All_Tickets_Original(Linea)
        End If
    End Function

    ''' <summary>
    ''' Positions 3 to 7, returned as text with any leading zeros kept.
    ''' </summary>
    Public Function Numero_Ticket_Epelsa_All_Tickets_Original(ByVal Linea As String) As String
        Numero_Ticket_Epelsa_All_Tickets_Original = Mid(Linea, 3, 5)
	End Function

    ''' <summary>
    ''' Builds the employee code by putting the till number, passed through formato with pattern
    ''' "00", in front of the two characters at positions 14 and 15.
    ''' </summary>
    Public Function Empleado_Epelsa_All_Tickets(ByVal Linea As String, ByVal Caja As Short) As String
        Empleado_Epelsa_All_Tickets = formato(Caja, "00", 0) & Mid(Linea, 14, 2)
	End Function

    ''' <summary>
    ''' Five characters at positions 16 to 20, returned as text.
    ''' </summary>
    Public Function Cliente_Epelsa_All_Tickets(ByVal Linea As String) As String
        Cliente_Epelsa_All_Tickets = Mid(Linea, 16, 5)
	End Function

    ''' <summary>
    ''' The date occupies positions 21 to 26 as three two-digit groups.
    ''' </summary>
    Public Function Fecha_Epelsa_All_Tickets(ByVal Linea As String) As String

        ' Six zeros mean the ticket carries no date. In that case the value comes from
        ' Dato_Especial with "!HOY" instead of being parsed.
        If Mid(Linea, 21, 6) = "000000" Then
            Fecha_Epelsa_All_Tickets = Dato_Especial("!HOY", "", "", True, "", "", "", "", 0)
        Else
            ' Joins the groups as first/second/20third. The century is fixed at 20, and the digits
            ' are not checked, so invalid digits pass through unchanged.
            Fecha_Epelsa_All_Tickets = Mid(Linea, 21, 2) & "/" & Mid(Linea, 23, 2) & "/20" & Mid(Linea, 25, 2)
        End If

	End Function

    Public Function Hora_Epelsa_All_Tickets(ByVal Linea As String) As Double
        ' Six digits at positions 27 to 32 are divided by 10000. For example, "143015" gives
        ' 14.3015: the whole part is the first pair and the decimals hold the next two pairs. Text
        ' that is not numeric throws during the implicit conversion.
        Hora_Epelsa_All_Tickets = Mid(Linea, 27, 6) / 10000
	End Function

    Public Function Cancelado_Epelsa_All_Tickets(ByVal Linea As String) As Boolean
        ' Only a "0" at position 37 means the ticket is not cancelled. Any other character, and
        ' also an empty result from a line shorter than 37 characters, counts as cancelled.
        If Mid(Linea, 37, 1) = "0" Then
            Cancelado_Epelsa_All_Tickets = False
        Else
            Cancelado_Epelsa_All_Tickets = True
        End If
    End Function

    ''' <summary>
    ''' Raised by the scale control for each ticket it receives during a download.
    ''' </summary>
    Private Sub EpelTest_TicketReceived(sender As Object, e As AxEpelOcx.__Epel_TicketReceivedEvent) Handles EpelTest.TicketReceived
        Forms(Loc_IdPantalla).Panta.Msg2.Text = "Recibiendo ticket " & e.nTicket.ToString
        ' DoEvents lets the label repaint while the download keeps the UI thread busy. It also
        ' processes other pending input at this point.
        System.Windows.Forms.Application.DoEvents()
        ' Set again on every ticket, so the wait cursor is restored after DoEvents.
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
    End Sub

    ''' <summary>
    ''' Matching is on exact text, so "1" does not match "01" and surrounding spaces prevent a
    ''' match. The four-digit codes carry the control's own messages, and the two-digit codes have a
    ''' separate message list.
    ''' </summary>
    Public Function Epelsa_Err(ByVal Werr As String) As String
        Epelsa_Err = ""
        Select Case Werr
            Case "1000" 'Timeout intentando comunicar, se ha intentado repetidas veces establecer comunicación, pero ha sido imposible.
                Epelsa_Err = "Timeout intentando comunicar, se ha intentado repetidas veces establecer comunicación, pero ha sido imposible."
            Case "1001" 'Error de checksum, ha llegado información desde la balanza, pero con checksum incorrecto.
                Epelsa_Err = "Error de checksum, ha llegado información desde la balanza, pero con checksum incorrecto."
            Case "1002" 'Se han intentado enviar datos fuera de rango
                Epelsa_Err = "Se han intentado enviar datos fuera de rango"
            Case "1003" 'El OCX está ocupado comunicando.
                Epelsa_Err = "El OCX está ocupado comunicando."
            Case "1004" 'El OCX no está configurado
                Epelsa_Err = "El OCX no está configurado"
            Case "1010" 'Función no soportada por la balanza, o en el modo de trabajo indicado
                Epelsa_Err = "Función no soportada por la balanza, o en el modo de trabajo indicado"
            Case "1020" 'Error : apertura de puerto serie denegada por el s.o.
                Epelsa_Err = "Error : apertura de puerto serie denegada por el s.o."
            Case "1101" 'Error de acceso a fichero
                Epelsa_Err = "Error de acceso a fichero"
            Case "1102" 'Recogida de tiquets cancelada por usuario
                Epelsa_Err = "Recogida de tiquets cancelada por usuario"
            Case "6000" 'Fallo de Enlace con el Servidor Remoto
                Epelsa_Err = "Fallo de Enlace con el Servidor Remoto"
            ' "00" still produces a message ("00:No hay error."), so callers must check the code
            ' itself, not whether the text is empty.
            Case "00"
                Epelsa_Err = "No hay error."
            Case "01"
                Epelsa_Err = "Error indeterminado."
            Case "02"
                Epelsa_Err = "Función no contemplada."
            Case "03"
                Epelsa_Err = "Datos del mensaje no interpretables."
            Case "04"
                Epelsa_Err = "No se ha encontrado el dato."
            Case "05"
                Epelsa_Err = "Error de Base de datos."
            Case "10"
                Epelsa_Err = "Sección inexistente "
            Case "11"
                Epelsa_Err = "Subsección inexistente"
            Case "12"
                Epelsa_Err = "Familia inexistente"
            Case "13"
                Epelsa_Err = "No hay nivel superior     (ej - No hay sección de subsección)"
            Case "14"
                Epelsa_Err = "Sección, subsección o familia marcada como eliminada   "
            Case "15"
                Epelsa_Err = "No se permite cambiar de sección  (ej - No se permite cambiar de sección de balanzas)"
            Case "16"
                Epelsa_Err = "La sección tiene artículos programados"
            Case "17"
                Epelsa_Err = "Hay niveles inferiores.      (ej.: La sección tiene subsecciones)"
            Case "18"
                Epelsa_Err = "La sección tiene balanzas asignadas."
            Case "20"
                Epelsa_Err = "Numero de equipo incorrecto "
            Case "21"
                Epelsa_Err = "Tipo de equipo incorrecto"
            Case "22"
                Epelsa_Err = "El equipo esta conectado"
            Case "23"
                Epelsa_Err = "El equipo no tiene publicidad"
            Case "24"
                Epelsa_Err = "El equipo no tiene cabeceras ni leyendas"
            Case "25"
                Epelsa_Err = "El equipo esta desconectado"
            Case "26"
                Epelsa_Err = "Se están programando teclas a toda una sección."
            Case "30"
                Epelsa_Err = "Vendedor marcado como eliminado"
            Case "31"
                Epelsa_Err = "Vendedor conectado a la red de balanzas"
            Case "32"
                Epelsa_Err = "Vendedor no conectado a la red de balanzas"
            Case "33"
                Epelsa_Err = "El vendedor tiene un ticket abierto"
            Case "34"
                Epelsa_Err = "El vendedor no tiene ticket abierto"
            Case "35"
                Epelsa_Err = "Tecla de vendedor ya asignada a otro"
            Case "40"
                Epelsa_Err = "Error en la forma de venta (peso o unidades)"
            Case "41"
                Epelsa_Err = "No se puede cambiar forma venta (hay totales) "
            Case "42"
                Epelsa_Err = "Código de plu repetido"
            Case "43"
                Epelsa_Err = "El precio no puede ser cero"
            Case "44"
                Epelsa_Err = "Articulo marcado como eliminado"
            Case "50"
                Epelsa_Err = "Tipo de descriptivo incorrecto"
            Case "51"
                Epelsa_Err = "Numero de líneas incorrecto"
            Case "52"
                Epelsa_Err = "Tipo de letra incorrecta"
            Case "60"
                Epelsa_Err = "Formato de fecha incorrecto"
            Case "61"
                Epelsa_Err = "Formato de hora incorrecto"
            Case "62"
                Epelsa_Err = "Código de barras incorrecto"
            Case "70"
                Epelsa_Err = "No se puede borrar la base de datos"
            Case "71"
                Epelsa_Err = "Tiempo de espera de confirmación acabado"
            Case "72"
                Epelsa_Err = "Red de balanzas conectada"
            Case "73"
                Epelsa_Err = "Red de balanzas desconectada"
            Case "74"
                Epelsa_Err = "Hay vendedores conectados a la red de balanzas"
            Case "75"
                Epelsa_Err = "Hay balanzas que no han enviado el total local"
            Case "76"
                Epelsa_Err = "No se ha podido grabar la fecha o la hora"
            Case "77"
                Epelsa_Err = "Hay petición de total local pendiente "
            Case "78"
                Epelsa_Err = "El concentrador esta realizando la puesta a cero."
            Case "80"
                Epelsa_Err = "El tipo de numeración de ticket no es compatible con el concentrador."
            Case "81"
                Epelsa_Err = "El ticket solicitado no esta cerrado."
            Case "82"
                Epelsa_Err = "Se está realizando el listado de tickets."
        End Select
        ' The code always comes first, separated by a colon, even when no description matched.
        Epelsa_Err = Werr & ":" & Epelsa_Err
    End Function

#If False Then ' Fuera de la compilación: la cabecera que rellena el código de tickets es EpelOcx.Epel_CabTick de la balanza (date, Task, tipoPago)
    Public Structure Epel_CabTick
        Dim Type As Int64
        Dim NTicket As Int64
        Dim Section As Int64
        Dim Vendor As Int64
        Dim Client As Int64
        Dim Machine As Int64
        Dim NLines As Int64
        Dim Positive As Int64
        Dim Amount As Int64
        Dim Hour As String
        Dim EDate As String
        Dim Lines() As Epel_LinTick
        Dim Cancelled As Int64
        Dim P1 As Int64
        Dim P2 As Int64
    End Structure
#End If
    ''' <summary>
    ''' Mode and Number plus ten barcode format strings in two groups of five (Net_ and Local_),
    ''' with the same five kinds in each group.
    ''' </summary>
    Public Structure Epel_BArCode
        Dim Mode As Int64
        Dim Number As Int64
        Dim Net_Sale As String
        Dim Net_Super As String
        Dim Net_Mix As String
        Dim Net_Pack1 As String
        Dim Net_Pack2 As String
        Dim Local_Sale As String
        Dim Local_Super As String
        Dim Local_Mix As String
        Dim Local_Pack1 As String
        Dim Local_Pack2 As String
    End Structure

    ''' <summary>
    ''' Repeats every field of Epel_Item in the same order and adds Vat, EAN13 and two arrays. Desc
    ''' and FDesc are Nothing in a new value and must be sized with ReDim before any element is
    ''' written.
    ''' </summary>
    Public Structure Epel_FullItem
        Dim Code As Int64
        Dim Plu As Int64
        Dim Sec As Int64
        Dim SubSec As Int64
        Dim Family As Int64
        Dim Price As Int64
        Dim Weight As Int64
        Dim Caducity As Int64
        Dim Font As Int64
        Dim Text As String
        Dim Tare As Int64
        Dim Pref As Int64
        Dim Etq As Int64
        Dim Vat As Int64
        Dim EAN13 As String
        Dim Desc() As String
        Dim FDesc() As Int64
    End Structure

    ''' <summary>
    ''' Five headings and five legends, each with a matching numeric F field, numbered 1 to 5.
    ''' Changing one list means keeping the three parallel sets aligned.
    ''' </summary>
    Public Structure Epel_HeadingLegend
        Dim Mode As Int64
        Dim Number As Int64
        Dim FHeading1 As Int64
        Dim FHeading2 As Int64
        Dim FHeading3 As Int64
        Dim FHeading4 As Int64
        Dim FHeading5 As Int64
        Dim FLegend1 As Int64
        Dim FLegend2 As Int64
        Dim FLegend3 As Int64
        Dim FLegend4 As Int64
        Dim FLegend5 As Int64
        Dim Heading1 As String
        Dim Heading2 As String
        Dim Heading3 As String
        Dim Heading4 As String
        Dim Heading5 As String
        Dim Legend1 As String
        Dim Legend2 As String
        Dim Legend3 As String
        Dim Legend4 As String
        Dim Legend5 As String
    End Structure
    ''' <summary>
    ''' Same fields, in the same order, as the start of Epel_FullItem, so values can be copied field
    ''' by field between the two.
    ''' </summary>
    Public Structure Epel_Item
        Dim Code As Int64
        Dim Plu As Int64
        Dim Sec As Int64
        Dim SubSec As Int64
        Dim Family As Int64
        Dim Price As Int64
        Dim Weight As Int64
        Dim Caducity As Int64
        Dim Font As Int64
        Dim Text As String
        Dim Tare As Int64
        Dim Pref As Int64
        Dim Etq As Int64
    End Structure

    ''' <summary>
    ''' One line of a ticket. Positive, Weighted and Cancelled are Int64 rather than Boolean, so
    ''' tests must compare numbers, not use them as flags.
    ''' </summary>
    Public Structure Epel_LinTick
        Dim Amount As Int64
        Dim Number As Int64
        Dim Item_Code As Int64
        Dim Item_Price As Int64
        Dim Item_Pes As Int64
        Dim Positive As Int64
        Dim Weighted As Int64
        Dim Cancelled As Int64
        Dim BovineCard As Int64
    End Structure
    ''' <summary>
    ''' Identifiers, registrations, dates and sex are stored as text, and the numeric codes,
    ''' Category, Race, Age and Weight as Int64.
    ''' </summary>
    Public Structure Epel_Card
        Dim Number As Int64
        Dim Identifier As String
        Dim BirthCode As Int64
        Dim BreedingCode As Int64
        Dim SlaughterCode As Int64
        Dim ButcheringCode As Int64
        Dim ProductionCode As Int64
        Dim SlaughterReg As String
        Dim ButcheringReg As String
        Dim Category As Int64
        Dim Race As Int64
        Dim SlaughterDate As String
        Dim Age As Int64
        Dim Sex As String
        Dim FreeText As String
        Dim BirthDate As String
        Dim ButcheringDate As String
        Dim SetNumber As String
        Dim Weight As Int64
    End Structure

    ''' <summary>
    ''' Offers is Nothing in a new value and must be sized before it is filled.
    ''' </summary>
    Public Structure Epel_Publi
        Dim Mode As Int64
        Dim Number As Int64
        Dim Status As Int64
        Dim Banner As String
        Dim Offers() As String
    End Structure

    ''' <summary>
    ''' Totals for one item on one machine. Adate is an Int64 here, unlike the string dates in the
    ''' ticket and card structures.
    ''' </summary>
    Public Structure Epel_TotItem
        Dim codeMach As Int64
        Dim codePlu As Int64
        Dim weight As Int64
        Dim units As Int64
        Dim amount As Int64
        Dim positive As Int64
        Dim operations As Int64
        Dim Adate As Int64
        Dim type As Int64
    End Structure

    ''' <summary>
    ''' Totals for one vendor on one machine. It shares codeMach, Adate and type with the item and
    ''' machine totals.
    ''' </summary>
    Public Structure Epel_TotVen
        Dim codeMach As Int64
        Dim codeVen As Int64
        Dim cancelAmount As Int64
        Dim units As Int64
        Dim amount As Int64
        Dim positive As Int64
        Dim cancelOperations As Int64
        Dim numTiquets As Int64
        Dim negativeAmount As Int64
        Dim debitAmount As Int64
        Dim Adate As Int64
        Dim type As Int64
    End Structure

    ''' <summary>
    ''' Totals for one machine, identified by codeMach, with the same Adate and type fields as the
    ''' other totals.
    ''' </summary>
    Public Structure Epel_TotMaq
        Dim amount As Int64
        Dim positive As Int64
        Dim units As Int64
        Dim operations As Int64
        Dim numTiquets As Int64
        Dim codeMach As Int64
        Dim Adate As Int64
        Dim type As Int64
    End Structure
    ''' <summary>
    ''' Five VAT type values held as separate fields rather than an array, so code that walks them
    ''' must name each field.
    ''' </summary>
    Public Structure Epel_Vat
        Dim type1 As Int64
        Dim type2 As Int64
        Dim type3 As Int64
        Dim type4 As Int64
        Dim type5 As Int64
    End Structure

End Class
