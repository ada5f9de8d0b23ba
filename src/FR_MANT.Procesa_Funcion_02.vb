Partial Public Class FR_MANT
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Segundo grupo de instrucciones FUN- de los guiones: listas secundarias y sus líneas, la lista
    ''' principal, pestañas, textos y las pantallas que abre un guion. Igual que Procesa_Funcion_01:
    ''' Funcion es el nombre de 11 caracteres con su "=", Parametros el texto que le sigue, y un
    ''' nombre desconocido sólo pone a False Funcion_Procesada.
    ''' </summary>
    Private Function Procesa_Funcion_02(ByVal LParametros_Llamada As String, ByVal Parametros As String, ByVal Funcion As String, ByRef Funcion_Procesada As Boolean) As String

        Dim LFuncion As String
        Dim LCadena As String
        Dim LCampos() As String
        Dim LPos_Grid As Short
        Dim LTexto1 As MiTextbox
        Dim LValor As Object

        ' Todo Case que coincide cuenta como procesado; sólo Case Else lo pone a False.
        Funcion_Procesada = True

        LFuncion = ""

        Select Case Funcion

            '   FUN-PROXIM-LIN=DAC   Va a la próxima línea de una lista secundaria
            Case "PROXIM-LIN="

                MoveNext_Detalle(Gi(Traduce_Campos(Parametros, False)), True)

            '   FUN-ANTERI-LIN=DAC   Va a la línea anterior de una lista secundaria
            Case "ANTERI-LIN="

                MovePrevious_Detalle(Gi(Traduce_Campos(Parametros, False)), True)

            '   FUN-PRIMER-LIN=DAC   Va a la primera línea de una lista secundaria
            Case "PRIMER-LIN="

                MoveFirst_Detalle(Gi(Traduce_Campos(Parametros, False)), True)

            '   FUN-ULTIMA-LIN=DAC   Va a la última línea de una lista secundaria
            Case "ULTIMA-LIN="

                MoveLast_Detalle(Gi(Traduce_Campos(Parametros, False)), True)

            '   FUN-AÑADELINEA=DAC   Genera una línea nueva en una lista secundaria
            Case "AÑADELINEA="

                Inserta_Linea(Gi(Traduce_Campos(Parametros, False)))

            '   FUN-BORRALINEA=DAC   Borra la línea actual de una lista secundaria
            Case "BORRALINEA="

                Bajas_Grid_Linea(Traduce_Campos(Parametros, False), False)

            '   FUN-GRABALINEA=DAC   Graba la línea actual de una lista secundaria
            Case "GRABALINEA="

                ' Se graba como Graba_Grids graba una línea pendiente: sólo se escribe una línea válida.
                LPos_Grid = Gi(Traduce_Campos(Parametros, False))
                If Linea_ok(LPos_Grid) Then Graba_Detalle(LPos_Grid, True, True)

            '   FUN-GRABAR-LIS=      Graba todos los cambios pendientes en las listas
            Case "GRABAR-LIS="

                Graba_Grids("")

            '   FUN-ACTIVA-LIS=DAC / FUN-DESACT-LIS=DAC   Activa o desactiva una lista secundaria
            Case "ACTIVA-LIS=", "DESACT-LIS="

                Act_Des_Lis(Gi(Traduce_Campos(Parametros, False)), Funcion = "ACTIVA-LIS=")

            '   FUN-CALCMAXLIN=DFC|LINDFC   Valor máximo de una columna de la lista de ese nombre
            Case "CALCMAXLIN="

                LCampos = Get_Campos(Traduce_Campos(Parametros, False))
                LPos_Grid = Gi(LCampos(1))

                LFuncion = "0"
                If GridDs(LPos_Grid) IsNot Nothing AndAlso GridDs(LPos_Grid).Tables.Count > 0 Then
                    LValor = GridDs(LPos_Grid).Tables(0).Compute("MAX(" & LCampos(2) & ")", "")
                    If LValor IsNot DBNull.Value Then LFuncion = CStr(LValor)
                End If

            '   FUN-ACTU-LIS-C=CAC|ESTCAC = 'P' AND ...   Actualiza la lista con esas condiciones
            Case "ACTU-LIS-C="

                ' El primer campo nombra la lista. Una lista secundaria se actualiza con la
                ' condición en lugar de la suya; cualquier otro nombre es la lista principal, cuya búsqueda
                ' pasa a ser la condición.
                LCampos = Get_Campos(Traduce_Campos(Parametros, False))

                If Gi.Contains(LCampos(1)) Then
                    Actualiza_Grid(Gi(LCampos(1)), True, LCampos(2), True)
                Else
                    Aceptar(LCampos(2), "", "")
                End If

            '   FUN-ACTULISTAS=      Actualiza todas las listas secundarias
            Case "ACTULISTAS="

                Actualiza_Grids(True, True)

            '   FUN-REFRES-DAT=      Refresca los datos de la pantalla (NO-LISTAS: sin las listas)
            Case "REFRES-DAT="

                ' No se vuelve a leer nada mientras se da de alta o se modifica un registro.
                If Es_Alta Or Es_Modi Then GoTo Salir_Funcion

                If Hay_Lista Then Aceptar("", "", "")
                If Parametros <> "NO-LISTAS" Then Actualiza_Grids(True, True)

            '   FUN-ENFOCA-LIS=      Enfoca la lista principal
            Case "ENFOCA-LIS="

                Enfoca_Lista()

            '   FUN-ACEPTA-BUS=AND ...   Acepta la búsqueda añadiendo esa condición
            Case "ACEPTA-BUS="

                Aceptar("", Parametros, "")

            '   FUN-BUSCAR-PAL= / BUSCAR-PCL= / BUSCAR-PPL=   Busca artículos, clientes o
            '   proveedores por las palabras de su descripción o nombre
            Case "BUSCAR-PAL=", "BUSCAR-PCL=", "BUSCAR-PPL="

                ' Las palabras van a la descripción (artículos) o al nombre (clientes,
                ' proveedores) como patrón, y la búsqueda de la propia pantalla se hace con él.
                If Funcion = "BUSCAR-PAL=" Then LCadena = "DES" & Fic Else LCadena = "NOM" & Fic

                Buscar()
                If Existe_Texto(LCadena) Then Texto(LCadena).Text = "*" & Replace(Trim(Parametros), " ", "*") & "*"
                Aceptar("", "", "")

            '   FUN-BUSCA-TODO=      Busca un texto en todos los datos de la pantalla
            Case "BUSCA-TODO="

                LCadena = InputBox("Texto a buscar", "Buscar en la pantalla")
                If LCadena <> "" Then Busca_Texto(LCadena)

            '   FUN-ACTIVA-TAB=3     Activa una pestaña (la primera es 1)
            Case "ACTIVA-TAB="

                LPos_Grid = Val(Traduce_Campos(Parametros, False))

                If Tabs > 0 AndAlso LPos_Grid >= 1 AndAlso LPos_Grid <= Tab.TabPages.Count Then
                    Tab.SelectedIndex = LPos_Grid - 1
                    Tab_Cambiado_Acciones = True
                End If

            '   FUN-TABVISIBLE=2|NO  Oculta (NO) o muestra (SI) una pestaña (la primera es 1)
            Case "TABVISIBLE="

                LCampos = Get_Campos(Traduce_Campos(Parametros, False))
                LPos_Grid = Val(LCampos(1))

                If Tabs > 0 AndAlso LPos_Grid >= 1 AndAlso LPos_Grid <= Tab.TabPages.Count Then
                    ' TabOcultos guarda las pestañas ocultas como "|n|", que lee el pintado de las pestañas.
                    TabOcultos = Replace(TabOcultos, "|" & LPos_Grid & "|", "")
                    If LCampos(2) = "NO" Then
                        TabOcultos = TabOcultos & "|" & LPos_Grid & "|"
                        Tab.TabPages(LPos_Grid - 1).Hide()
                    Else
                        Tab.TabPages(LPos_Grid - 1).Show()
                    End If
                End If

            '   FUN-ENFOCA-TXT=CODCLI   Pone el cursor en un texto
            Case "ENFOCA-TXT="

                LCadena = Traduce_Campos(Parametros, False)
                If LCadena = "!ULTENF" Then LCadena = Ultimo_Txt

                If Existe_Texto(LCadena) Then
                    LTexto1 = Texto(LCadena)
                    ' Un texto de otra pestaña sólo puede tomar el foco cuando se muestra su pestaña.
                    If Tabs > 0 AndAlso (Tab_Act() <> Campos_Tab(LTexto1.Caption) - 1 And Campos_Tab(LTexto1.Caption) <> 0) Then
                        Tab.SelectedIndex = Campos_Tab(LTexto1.Caption) - 1
                    End If
                    LTexto1.Focus()
                    Ultimo_Txt_Clickeado = LTexto1.Nombre
                    ' El foco que se pone aquí se mantiene: ni el foco por defecto de la pantalla ni el paso al
                    ' texto siguiente tras Intro lo cambian.
                    Ha_Enfocado_Txt_En_Acciones = True
                    Ha_Enfocado_Txt_En_Txt_Acd = True
                End If

            '   FUN-MUESTRATXT=      Muestra todos los textos de la pantalla
            Case "MUESTRATXT="

                For LPos_Grid = 0 To UBound(MTxt) - 1
                    MTxt(LPos_Grid).Visible = True
                Next

            '   FUN-ENABLETTXT=      Habilita todos los textos de la pantalla
            Case "ENABLETTXT="

                For LPos_Grid = 0 To UBound(MTxt) - 1
                    MTxt(LPos_Grid).ReadOnly = False
                    Color_Texto(MTxt(LPos_Grid), False)
                Next

            '   FUN-ENABLETBOT=      Habilita todos los botones de la pantalla
            Case "ENABLETBOT="

                For LPos_Grid = 0 To UBound(MBot) - 1
                    MBot(LPos_Grid).Enabled = True
                Next

            '   FUN-COMACT-CUA=@TEXTODELCUADRO   Activa el cuadro del texto según lo esté el texto
            Case "COMACT-CUA="

                ' El argumento nombra el texto, así que su @ o # se quita en lugar de traducirse.
                LCadena = Replace(Replace(Parametros, "@", ""), "#", "")
                If Existe_Texto(LCadena) Then Enable_Cuadro(Texto(LCadena))

            '   FUN-TEXTOLABEL=DATO|Cantidad   Pone el texto de un label
            Case "TEXTOLABEL="

                LCampos = Get_Campos(Parametros)
                If Existe_Label(LCampos(1)) Then Label(LCampos(1)).Text = Traduce_Campos(LCampos(2), False)

            '   FUN-ABRE-PANTA=M-ART|(ACCIONES)|SI|MODAL   Abre una pantalla y le pasa las acciones
            Case "ABRE-PANTA="

                ' El campo 3 SI vuelve a cargar la pantalla aunque esté guardada en memoria; el campo 4 MODAL
                ' espera a que se cierre. Como en el enlace de un botón, las acciones se traducen
                ' aquí, así que @ y ! nombran los datos de esta pantalla, y se ejecutan en la pantalla abierta.
                LCampos = Get_Campos(Parametros)
                ReDim Preserve LCampos(4)

                LCadena = Traduce_Campos(LCampos(1), False)
                Comm_Pantalla = LCadena
                Comm_Pantalla_Acciones = Traduce_Campos(Cadena(LCampos(2)), False)

                Abre_Form(LCadena, LCampos(3) = "SI", LCampos(4) = "MODAL")

            '   FUN-MUESTRAMEN=01/01/2024   Abre los mensajes pendientes del usuario (M-POB); con una
            '   fecha, sólo los de ese día
            Case "MUESTRAMEN="

                Muestra_Mensajes(Traduce_Campos(Parametros, False))

            '   FUN-TECLADOTAC=CODDAC|0|400   Abre el teclado táctil TAC-TEC en esa posición para el
            '   texto en que se está
            Case "TECLADOTAC="

                LCampos = Get_Campos(Traduce_Campos(Parametros, False))
                ReDim Preserve LCampos(3)
                Comm_Par1 = LCampos(2)
                Comm_Par2 = LCampos(3)
                Comm_Pantalla = "TAC-TEC"
                Abre_Form("TAC-TEC", False)

            '   FUN-MANT-TECLA=1     Una tecla del teclado táctil TAC-TEC: la recibe el último texto de
            '   la pantalla desde la que se abrió (BACKSPACE borra, ENTER hace antes sus acciones)
            Case "MANT-TECLA="

                LPos_Grid = Val(Mid(Glo_PantaOriginal, 4))
                If LPos_Grid > 0 AndAlso LPos_Grid <= UBound(Forms) AndAlso Forms(LPos_Grid).Panta IsNot Nothing Then
                    Forms(LPos_Grid).Panta.FR_Mant_Tecla(Traduce_Campos(Parametros, False))
                End If

            '   FUN-PREP-ENVIO=ORIGEN|DESTINO|0|CAMPO|CAMPO...   Prepara el envío de datos a la
            '   pantalla que abrió ésta (la que se está ejecutando)
            Case "PREP-ENVIO="

                ' La misma preparación que hace la pantalla cuando se abre con Comm_Envio: puede
                ' enviar cuando hay al menos cinco campos.
                Loc_Envio = Traduce_Campos(Parametros, False)
                Enviable = UBound(Get_Campos(Loc_Envio)) >= 5
                If Existe_Boton("HER-ENV") Then Boton("HER-ENV").Enabled = Enviable

            '   FUN-ACC-ABRFRM=(ACCIONES)   Acciones que se ejecutan al cargar la pantalla
            Case "ACC-ABRFRM="

                Acc_AbrFrm_Pendientes = Parametros

            '   FUN-EJECUTABOT=HER-BUS   Realiza las acciones de un botón (también BOT-HER-BUS)
            Case "EJECUTABOT="

                Boton_Click(Boton(Traduce_Campos(Parametros, False)), New EventArgs())

            '   FUN-CANCELAR--=      Cancela lo que se esté haciendo (altas o modificaciones)
            Case "CANCELAR--="

                Cancelar()

            Case Else

                Funcion_Procesada = False

        End Select

Salir_Funcion:

        If LCampos IsNot Nothing Then LCampos = Nothing

        Procesa_Funcion_02 = LFuncion

    End Function

End Class
