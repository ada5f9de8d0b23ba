' Builds the touch-screen sales buttons on the first tab page in three passes: articles grouped by
' family, then families, then users. Each set is laid out in a grid sized by screen parameters,
' with "-"/"+" paging buttons when the set does not fit on one page. Every button is added to the
' tab page, given a same-named string column in Botones and an action script in Acc, and
' registered through Añade_Boton. Articles and families also get a PictureBox in MIma with the
' button's place, size and name. The running index oldind_boton spans all three passes and is
' written into FAM (BOTARTINI, BOTARTFIN, IBOT), ART and USU rows (IBOT) and the BOTINI/BOTFIN
' text fields.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Math

Partial Public Class FR_MANT
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Reads the ART, FAM and USU grid datasets, so they must be loaded first. ART rows are walked
    ''' in table order and grouped by consecutive FAMART values. FAM rows receive NUMBOTONES,
    ''' BOTARTINI, BOTARTFIN and IBOT, and ART rows receive ISNART and IBOT.
    ''' </summary>
    Private Sub TpvTac_Inicio()
        Dim ColorBot(20) As System.Drawing.Color
        Dim ColorTex(20) As System.Drawing.Color
        Dim Bot As MiButton
        Dim FilDep As Integer
        Dim Col_i, Fil_i, Col_Categ_i, Fil_Categ_i, Col_Dep_i, Fil_Dep_i As Integer
        Dim Col_x, Fil_x, Col_Categ_x, Fil_Categ_x, Col_Dep_x, Fil_Dep_x As Integer
        Dim Col_CesCli_i, Fil_CesCli_i, Col_CesCli_x, Fil_CesCli_x As Integer
        Dim ColumnaCAC, FilaCAC As Integer

        Dim dc As System.Data.DataColumn
        Dim ContTab, oldind_boton As Short
        Dim ir As DataRow
        Dim ColDep, Hay, oldind_elim As Short
        Dim LocX_Ini, LocY_Ini As Integer
        Dim Indice, Familia, indice_ima As Integer
        Dim Acc, ConfigRuta As String
        Dim ImpreFamArt, CodPantalla, ImpDobleTac As String
        Dim IrsT() As DataRow
        Dim FilaImp As Integer
        Dim IsNewImage As Boolean
        Dim Imagen As Image = Nothing
        Dim WARTPADRE As String
        '''''+++++++++++++++++++
        '''++++++ CONFI_TAC
        '''+++++++++++++++++++ 
        ConfigRuta = "512"
        ImpreFamArt = ""
        WARTPADRE = ""
        ' The parameter prefix comes from Pantalla: dashes are dropped, "PED" becomes "TPV", the
        ' ALBPESTAC and CAPTAC screens share TPVTAC, and TPVTACFR maps to TPVTAF. For example
        ' "CAP-TAC" gives "CAPTAC" and then "TPVTAC", so the layout reads TPVTAC001 to TPVTAC020.
        CodPantalla = Replace(Pantalla, "-", "")
        CodPantalla = Replace(CodPantalla, "PED", "TPV")
        If CodPantalla = "ALBPESTAC" Or CodPantalla = "CAPTAC" Then
            CodPantalla = "TPVTAC"
        End If
        CodPantalla = Replace(CodPantalla, "TPVTACFR", "TPVTAF")
        ' When this parameter is "N", articles and families always take the generic image branch
        ' further on, even if their row is already marked with "S".
        ImpDobleTac = Par(CodPantalla & "IMA")
        ' Parameters 001 and 002 are the horizontal and vertical gaps added between cells in all
        ' three grids. 003 and 004 are the article grid's columns and rows, 005 and 006 the
        ' article button width and height, and 007 and 008 the article grid origin.
        Col_Categ_i = Valor(Par(CodPantalla & "001"))
        Fil_Categ_i = Valor(Par(CodPantalla & "002"))
        Col_Dep_i = Valor(Par(CodPantalla & "003"))
        Fil_Dep_i = Valor(Par(CodPantalla & "004"))
        Col_i = Valor(Par(CodPantalla & "005"))
        Fil_i = Valor(Par(CodPantalla & "006"))
        Col_x = Valor(Par(CodPantalla & "007"))
        Fil_x = Valor(Par(CodPantalla & "008"))
        ' Parameters 009 and 010 are the family grid's columns and rows, 011 and 012 the family
        ' button size, and 013 and 014 the family grid origin. 015 and 016 are the user grid's
        ' columns and rows.
        Col_Categ_x = Valor(Par(CodPantalla & "009"))
        Fil_Categ_x = Valor(Par(CodPantalla & "010"))
        Col_Dep_x = Valor(Par(CodPantalla & "011"))
        Fil_Dep_x = Valor(Par(CodPantalla & "012"))
        Col_CesCli_i = Valor(Par(CodPantalla & "013"))
        Fil_CesCli_i = Valor(Par(CodPantalla & "014"))
        Col_CesCli_x = Valor(Par(CodPantalla & "015"))
        Fil_CesCli_x = Valor(Par(CodPantalla & "016"))
        ' Parameters 017 and 018 are the user button width and height, and 019 and 020 the user
        ' grid origin.
        ColumnaCAC = Valor(Par(CodPantalla & "017"))
        FilaCAC = Valor(Par(CodPantalla & "018"))
        LocX_Ini = Valor(Par(CodPantalla & "019"))
        LocY_Ini = Valor(Par(CodPantalla & "020"))
        '''''---
        IsNewImage = False
        ' ContTab never changes in this method, so every control goes onto TabPages(0), and every
        ' Botones caption starts with "01".
        ContTab = 1
        ' Each registered button is tracked through oldind_boton. After every Añade_Boton call the
        ' code treats its value as the index of the button just added, and stores it in BOTARTINI,
        ' BOTARTFIN, IBOT and the text fields.
        oldind_boton = UBound(MBot) - 1
        '''+++++++++++++++++++
        '''++++++ CONFI_TAC
        '''+++++++++++++++++++

        indice_ima = UBound(MIma)

        ' First pass counts the article rows of each family, children included, and stores the
        ' count in the family's NUMBOTONES. The second pass needs that total to decide on paging
        ' before it places the family's first button.
        Indice = 0
        ColDep = 0
        Hay = 0

        '''''''
        For Each ir In GridDs(Gi("ART")).Tables(0).Rows
            Version7.QuitarNulos(ir)
            ' A family's count is flushed when FAMART changes, so rows of one family must be
            ' contiguous. A second run of the same family would overwrite the first count. A
            ' leading FAMART of 0 matches the "no family yet" value and is never flushed.
            If Indice <> ir("FAMART") Then
                If Indice <> 0 Then
                    ' IrsT(0) assumes every FAMART has exactly one matching CODFAM row in FAM.
                    ' With none, the index raises an error.
                    IrsT = GridDs(Gi("FAM")).Tables(0).Select("CODFAM=" & Indice)
                    IrsT(0)("NUMBOTONES") = ColDep
                End If
                Indice = ir("FAMART")
                ColDep = 0
                Hay = 0
            End If
            ColDep += 1
        Next
        ' Writes the last family's count. The Integer is tested as a Boolean, so an empty ART
        ' table (Indice still 0) skips this.
        If Indice Then
            IrsT = GridDs(Gi("FAM")).Tables(0).Select("CODFAM=" & Indice)
            IrsT(0)("NUMBOTONES") = ColDep
        End If        ''''''''''

        ' Second pass places the article buttons. FilDep is the page number within the family,
        ' ColDep the slot count on that page, and FilaImp the family's last page used by the
        ' wrap-around actions.
        Dim Campo_FilaCAC, Campo_ColCAC, IndiceBotX, IndiceBotY As Integer
        Indice = 0
        Familia = 0
        FilDep = 1
        FilaImp = 1
        ColDep = 0
        Hay = 0
        IsNewImage = False
        ' Campo_ColCAC and Campo_FilaCAC are the design-space cursor for the next non-child
        ' article cell. They start at the article grid origin and reset on every family and page
        ' change.
        Campo_ColCAC = Col_x
        Campo_FilaCAC = Fil_x
        Dim iArtPadre As Boolean
        Dim HayHijo As Short = 0
        '''''''
        For Each ir In GridDs(Gi("ART")).Tables(0).Rows
            Version7.QuitarNulos(ir)
            ' On a new family, the paging state is rebuilt from the NUMBOTONES counted in the
            ' first pass.
            If Familia <> ir("FAMART") Then
                Hay = 0
                Familia = ir("FAMART")
                IrsT = GridDs(Gi("FAM")).Tables(0).Select("CODFAM=" & Familia)
                Dim NumBotones As Integer = IrsT(0)("NUMBOTONES")
                ' Hay becomes the count of the rows with a non-empty ARTPADRE across the whole ART
                ' table, not only this family. With no such rows it is 0. Without an ARTPADRE
                ' column it stays 0.
                If ir.Table.Columns.IndexOf("ARTPADRE") <> -1 Then Hay = UBound(GridDs(Gi("ART")).Tables(0).Select("ARTPADRE<>''")) + 1
                ' A paged article grid loses two cells to the "-" and "+" buttons. With 4 columns
                ' and 3 rows that leaves 10 articles per page. For 25 articles and Hay = 0,
                ' F_Redon gets 25 / 10 = 2.5. FilaImp is the last page number that the wrap-around
                ' targets below use.
                FilaImp = F_Redon((NumBotones - Hay) / (Col_Dep_i * Fil_Dep_i - 2), 1, True)
                FilDep = 1
                ColDep = 0
                ' Paging is needed only when the non-child articles exceed the whole grid. With 4
                ' columns and 3 rows, 12 articles fit on one page without "-"/"+", and 13 switch
                ' to pages of 10.
                If NumBotones - Hay > (Fil_Dep_i * Col_Dep_i) Then
                    IsNewImage = True
                Else
                    IsNewImage = False
                End If
                ' Hay is reused from here on to count child rows met so far in this family. It is
                ' reset per family, not per page.
                Hay = 0
                Campo_ColCAC = Col_x
                Campo_FilaCAC = Fil_x
            End If
            ' iArtPadre is True for an ordinary article. It is False only when the ARTPADRE column
            ' exists and the row's value is non-empty.
            iArtPadre = True
            If ir.Table.Columns.IndexOf("ARTPADRE") <> -1 Then
                If ir("ARTPADRE") <> "" Then
                    iArtPadre = False
                End If
            End If
            If iArtPadre Then
                ' Before placing a non-child article on a paged family, a full page opens a new
                ' one. ColDep counts every row placed on the page, children included. With 4x3 the
                ' 11th article sees ColDep 10, opens page 2, and becomes its slot 1.
                If IsNewImage And ColDep = Col_Dep_i * Fil_Dep_i - 2 Then
                    FilDep = FilDep + 1
                    ColDep = 0
                    Campo_ColCAC = Col_x
                    Campo_FilaCAC = Fil_x
                End If
            Else
                ' Child rows count toward Hay, so the row-wrap test further on can ignore them.
                Hay += 1
            End If
            ColDep = ColDep + 1
            ' The first slot of each page of a paged family creates that page's "-" and "+" pair.
            ' Every page gets its own two buttons, named and tagged with its page number.
            If IsNewImage And ColDep = 1 Then
                ''''''''''''''''''''   
                Bot = New MiButton

                ' The name is "ART", the family as 7 digits, the page as 2 digits, then "-". It
                ' doubles as the Botones column name, and DataColumnCollection.Add rejects a name
                ' already present.
                Bot.Nombre = "ART" & Format(Familia, "0000000") & Format(FilDep, "00") & "-"

                Bot.Name = Bot.Nombre
                ' "-" sits one unit inside the bottom-left cell of the article grid. Its y is the
                ' origin plus (rows - 1) times (button height + gap).
                Bot.Location = New System.Drawing.Point(Resolu(Col_x + 1, "X", PantaOriginalX, PantaOriginalY, "BOTLOCATION"),
                                                        Resolu(Fil_x + (Fil_Dep_i - 1) * (Fil_i + Fil_Categ_i) + 1, "Y", PantaOriginalX, PantaOriginalY, "BOTLOCATION"))
                Bot.Size = New System.Drawing.Size(Resolu(Col_i - 0, "X", PantaOriginalX, PantaOriginalY, "BOTSIZE"),
                                                    Resolu(Fil_i - 0, "Y", PantaOriginalX, PantaOriginalY, "BOTSIZE"))

                Bot.Font = New System.Drawing.Font(Me.Font.Name, Me.Font.Size * 2, Drawing.FontStyle.Bold)
                Bot.BackColor = Version7.MiColor(ConfigRuta)
                Bot.ForeColor = Version7.MiColor("501")

                ' The control is added to the tab page before the caption is built. IndexOf only
                ' finds it after Add, and returns -1 otherwise.
                Tab.TabPages(ContTab - 1).Controls.Add(Bot)
                dc = New System.Data.DataColumn

                dc.DataType = System.Type.GetType("System.String")
                dc.ColumnName = Bot.Nombre
                ' Caption is the 2-digit tab number followed by the control's position on the tab
                ' page, formatted through formato with "00000".
                dc.Caption = Format(ContTab, "00") & formato(Tab.TabPages(ContTab - 1).Controls.IndexOf(Bot), "00000", 0)
                Botones.Columns.Add(dc)
                Bot.Caption = Campos_Caption(ContTab, Tab.TabPages(ContTab - 1).Controls.IndexOf(Bot))
                ' All article controls start hidden here; none of them is made visible in this
                ' method.
                Bot.Visible = False
                Bot.Text = "-"

                '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
                Bot.Datos = "ARTPAG" & Format(Familia, "0000000") & Format(FilDep, "00") & "-"
                '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
                AddHandler Bot.BackColorChanged, AddressOf Boton_BackcolorChanged
                ' "-" on page 1 wraps to the last page FilaImp, and on other pages it goes back
                ' one page. With FilaImp 3, page 1's "-" calls ARTPAG03 and page 2's calls
                ' ARTPAG01.
                Acc = ""
                If FilDep = 1 Then
                    Acc &= "(FUN-TPV-TACFUN=ARTPAG" & Format(FilaImp, "00") & ")"
                Else
                    Acc &= "(FUN-TPV-TACFUN=ARTPAG" & Format(FilDep - 1, "00") & ")"
                End If
                Bot.Acc = Acc
                Añade_Boton(oldind_boton, Bot)

                ' BOTARTINI is set once, from the first button of the family, while still 0.
                ' BOTARTFIN moves to every new one, so the pair brackets all the family's buttons,
                ' paging pairs included. A nonzero starting BOTARTINI is left untouched.
                IrsT = GridDs(Gi("FAM")).Tables(0).Select("CODFAM=" & Familia)
                If IrsT(0)("BOTARTINI") = 0 Then
                    IrsT(0)("BOTARTINI") = oldind_boton
                End If
                IrsT(0)("BOTARTFIN") = oldind_boton
                '-----------------
                Bot = New MiButton
                Bot.Nombre = "ART" & Format(Familia, "0000000") & Format(FilDep, "00") & "+"
                Bot.Name = Bot.Nombre
                ' "+" sits one unit inside the bottom-right cell. Its x is the origin plus
                ' (columns - 1) times (button width + gap).
                Bot.Location = New System.Drawing.Point(Resolu(Col_x + (Col_Dep_i - 1) * (Col_i + Col_Categ_i) + 1, "X", PantaOriginalX, PantaOriginalY, "BOTLOCATION"),
                                                        Resolu(Fil_x + (Fil_Dep_i - 1) * (Fil_i + Fil_Categ_i) + 1, "Y", PantaOriginalX, PantaOriginalY, "BOTLOCATION"))
                Bot.Size = New System.Drawing.Size(Resolu(Col_i - 0, "X", PantaOriginalX, PantaOriginalY, "BOTSIZE"),
                                                    Resolu(Fil_i - 0, "Y", PantaOriginalX, PantaOriginalY, "BOTSIZE"))

                Bot.Font = New System.Drawing.Font(Me.Font.Name, Me.Font.Size * 2, Drawing.FontStyle.Bold)
                Bot.BackColor = Version7.MiColor(ConfigRuta)
                Bot.ForeColor = Version7.MiColor("501")
                Tab.TabPages(ContTab - 1).Controls.Add(Bot)
                dc = New System.Data.DataColumn

                dc.DataType = System.Type.GetType("System.String")
                dc.ColumnName = Bot.Nombre
                dc.Caption = Format(ContTab, "00") & formato(Tab.TabPages(ContTab - 1).Controls.IndexOf(Bot), "00000", 0)
                Botones.Columns.Add(dc)
                Bot.Caption = Campos_Caption(ContTab, Tab.TabPages(ContTab - 1).Controls.IndexOf(Bot))
                Bot.Visible = False
                Bot.Text = "+"
                '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
                Bot.Datos = "ARTPAG" & Format(Familia, "0000000") & Format(FilDep, "00") & "+"
                '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
                AddHandler Bot.BackColorChanged, AddressOf Boton_BackcolorChanged
                Acc = ""
                ' "+" on the last page FilaImp wraps to page 01, and on other pages it moves
                ' forward one page.
                If FilDep = FilaImp Then
                    Acc &= "(FUN-TPV-TACFUN=ARTPAG" & Format(1, "00") & ")"
                Else
                    Acc &= "(FUN-TPV-TACFUN=ARTPAG" & Format(FilDep + 1, "00") & ")"
                End If
                Bot.Acc = Acc
                Añade_Boton(oldind_boton, Bot)

                IrsT = GridDs(Gi("FAM")).Tables(0).Select("CODFAM=" & Familia)
                If IrsT(0)("BOTARTINI") = 0 Then
                    IrsT(0)("BOTARTINI") = oldind_boton
                End If
                IrsT(0)("BOTARTFIN") = oldind_boton
            End If

            ' On a paged family the first slot of the last row moves one cell right, leaving the
            ' bottom-left cell free for "-". With 4x3 that is slot 9 = 4*2+1, so slots 9 and 10
            ' fill columns 2 and 3 and "+" keeps column 4.
            If IsNewImage And ColDep = (Col_Dep_i * (Fil_Dep_i - 1) + 1) Then
                Campo_ColCAC = Campo_ColCAC + Col_i + Col_Categ_i
            End If
            '''''''''''''''''''   
            Bot = New MiButton

            ' Article buttons are named "ART", the family as 7 digits, the page as 2 digits and
            ' the slot as 2 digits. The same string feeds the colour action and the PictureBox
            ' name.
            Bot.Nombre = "ART" & Format(Familia, "0000000") & Format(FilDep, "00") & Format(ColDep, "00")

            Bot.Name = Bot.Nombre
            ' Non-child articles take the cursor cell. Children are placed here too, but are moved
            ' to their own layout further on.
            Bot.Location = New System.Drawing.Point(Resolu(Campo_ColCAC, "X", PantaOriginalX, PantaOriginalY, "BOTLOCATION"),
                                                    Resolu(Campo_FilaCAC, "Y", PantaOriginalX, PantaOriginalY, "BOTLOCATION"))
            Bot.Size = New System.Drawing.Size(Resolu(Col_i, "X", PantaOriginalX, PantaOriginalY, "BOTSIZE"),
                                                Resolu(Fil_i, "Y", PantaOriginalX, PantaOriginalY, "BOTSIZE"))
            Bot.BackColor = Version7.MiColor(ConfigRuta)
            Bot.ForeColor = Version7.MiColor("501")
            Tab.TabPages(ContTab - 1).Controls.Add(Bot)
            dc = New System.Data.DataColumn

            dc.DataType = System.Type.GetType("System.String")
            dc.ColumnName = Bot.Nombre
            dc.Caption = Format(ContTab, "00") & formato(Tab.TabPages(ContTab - 1).Controls.IndexOf(Bot), "00000", 0)
            Botones.Columns.Add(dc)
            Bot.Caption = Campos_Caption(ContTab, Tab.TabPages(ContTab - 1).Controls.IndexOf(Bot))
            '''''IMA_13112023
            iArtPadre = True
            If ir.Table.Columns.IndexOf("ARTPADRE") <> -1 Then
                If ir("ARTPADRE") <> "" Then
                    iArtPadre = False
                End If
            End If
            ' Only non-child articles advance the cursor one cell right, and wrap to the next row
            ' after every Col_Dep_i of them. A zero Col_Dep_i skips the wrap.
            If iArtPadre Then
                Campo_ColCAC = Campo_ColCAC + Col_i + Col_Categ_i
                If Col_Dep_i Then
                    ' Subtracting Hay leaves the non-child count. With 4 columns and rows A, B,
                    ' child, C, D, the wrap comes at D, where ColDep 5 minus Hay 1 gives 4.
                    If (CType(ColDep - Hay, Short) Mod Col_Dep_i = 0) Then
                        Campo_ColCAC = Col_x
                        Campo_FilaCAC = Campo_FilaCAC + Fil_i + Fil_Categ_i
                    End If
                End If
            End If
            Bot.Visible = False
            Bot.Text = ir("DESART")
            Bot.Datos = "ARTPAG" & Format(Familia, "0000000") & Format(FilDep, "00")
            Bot.Def = ir("CODART")
            '''''+++++++++++++++++  IMAGENES
            indice_ima = indice_ima + 1

            ' MIma and IndexIma grow together by one entry per article. Images are appended after
            ' any already present, since indice_ima started at UBound(MIma).
            ReDim Preserve MIma(indice_ima)
            ReDim Preserve IndexIma(indice_ima)
            MIma(indice_ima) = New PictureBox


            ' The PictureBox copies the button's scaled location and size, so it covers the same
            ' cell.
            MIma(indice_ima).Location = Bot.Location
            MIma(indice_ima).Size = Bot.Size

            ' The price column is chosen by the TPVTACPVP parameter. A value of "3" reads PV3ART,
            ' and that column must exist in ART. Group articles (AGRSNART "T") pass -1 instead of
            ' a price.
            Dim PrecioTac As Double = ir("PV" & Par("TPVTACPVP") & "ART")
            If ir("AGRSNART") = "T" Then
                PrecioTac = -1
            End If
            ' Rows not yet marked "S", or every row when ImpDobleTac is "N", get the generic
            ' button image. Other rows use the picture stored in IMAART.
            If ir("ISNART") <> "S" Or ImpDobleTac = "N" Then
                ' The generic file is loaded once into Imagen, and each button gets a Clone so
                ' they do not share one Image object.
                If Imagen Is Nothing Then
                    Imagen = Image.FromFile(Path.Combine(WsofysPath, "BpcBot01.png"))
                End If
                MIma(indice_ima).Image = Imagen.Clone()
                ' When Empresa("OKAYCON") is set, articles whose code begins with C03, C05, C06 or
                ' C07 replace the generic picture with their own file before text is drawn on it.
                If Empresa("OKAYCON") Then
                    If Mid(ir("CODART"), 1, 3) = "C03" Then
                        MIma(indice_ima).Image = Image.FromFile(WsofysPath & "\BpcBot02.png")
                    End If
                    If Mid(ir("CODART"), 1, 3) = "C05" Then
                        MIma(indice_ima).Image = Image.FromFile(WsofysPath & "\BpcBot03.png")
                    End If
                    If Mid(ir("CODART"), 1, 3) = "C06" Then
                        MIma(indice_ima).Image = Image.FromFile(WsofysPath & "\BpcBot04.png")
                    End If
                    If Mid(ir("CODART"), 1, 3) = "C07" Then
                        MIma(indice_ima).Image = Image.FromFile(WsofysPath & "\BpcBot05.png")
                    End If
                End If
                ' Mode "1" uses the full description with Normal size mode. The row is then marked
                ' ISNART "S", so a later build takes the stored-image branch unless ImpDobleTac is
                ' "N".
                MIma(indice_ima).Image = Datos_Imagen_Tpv(Pantalla, "ART", MIma(indice_ima).Image, ir("CODART"), ir("DESART"), PrecioTac, "1")
                MIma(indice_ima).SizeMode = PictureBoxSizeMode.Normal
                ir("ISNART") = "S"
            Else
                ' Stored images are read from IMAART, the description is cut to 20 characters,
                ' mode "2" is passed, and the picture is stretched to the cell.
                MIma(indice_ima).Image = Datos.Convierte_Dato_Imagen(ir, "IMAART")
                MIma(indice_ima).Image = Datos_Imagen_Tpv(Pantalla, "ART", MIma(indice_ima).Image, ir("CODART"), Mid(ir("DESART"), 1, 20), PrecioTac, "2")
                MIma(indice_ima).SizeMode = PictureBoxSizeMode.StretchImage
            End If
            ' The PictureBox shares the button's name and has PictureBox_Click attached, so a
            ' click on the image can be matched to its button by Nombre.
            MIma(indice_ima).Name = Bot.Nombre
            Tab.TabPages(ContTab - 1).Controls.Add(MIma(indice_ima))
            AddHandler MIma(indice_ima).Click, AddressOf Me.PictureBox_Click
            ' The tooltip showing the button name is attached only when Glo_Desarrollo is set.
            MIma(indice_ima).Visible = False
            If Glo_Desarrollo Then
                ToolTip1.SetToolTip(MIma(indice_ima), Bot.Nombre)
            End If
            If ir.Table.Columns.IndexOf("ARTPADRE") <> -1 Then
                ' Datos becomes "ARTPAG"+family+page, then "|IMA", the image index (at least 3
                ' digits), "AGRSNART=value", "|ARTPADRE=value". The image index ties the button to
                ' its MIma entry.
                Bot.Datos = Bot.Datos & "|IMA" & Format(indice_ima, "000") & "AGRSNART=" & ir("AGRSNART") & "|" & "ARTPADRE=" & ir("ARTPADRE")

                ' Child articles (non-empty ARTPADRE) have their own layout. Each new parent
                ' restarts at (Col_x, Fil_x) with its own child count, and the children fill Col_Dep_i per
                ' row. The Mod at 345 has no zero check, so Col_Dep_i must be nonzero here.
                If ir("ARTPADRE") <> "" Then
                    Bot.Datos &= "|AGRSNMAT=T"
                    ' WARTPADRE starts empty and child rows have a non-empty ARTPADRE, so the
                    ' first child always passes this test and sets IndiceBotX/IndiceBotY before
                    ' use. WARTPADRE is not reset per family.
                    If ir("ARTPADRE") <> WARTPADRE Then
                        IndiceBotX = Col_x
                        IndiceBotY = Fil_x
                        WARTPADRE = ir("ARTPADRE")
                        HayHijo = 0
                    End If
                    HayHijo += 1
                    ' The child's location replaces the one computed from the cursor, and the
                    ' PictureBox is moved with it to stay aligned.
                    Bot.Location = New System.Drawing.Point(Resolu(IndiceBotX, "X", PantaOriginalX, PantaOriginalY, "BOTLOCATION"),
                                                            Resolu(IndiceBotY, "Y", PantaOriginalX, PantaOriginalY, "BOTLOCATION"))
                    MIma(indice_ima).Location = Bot.Location
                    IndiceBotX = IndiceBotX + Col_i + Col_Categ_i
                    If HayHijo Mod Col_Dep_i = 0 Then
                        IndiceBotX = Col_x
                        IndiceBotY = IndiceBotY + Fil_i + Fil_Categ_i
                    End If
                End If

            Else
                ' Without an ARTPADRE column the Datos suffix keeps the same shape, with an empty
                ' ARTPADRE value.
                Bot.Datos = Bot.Datos & "|IMA" & Format(indice_ima, "000") & "AGRSNART=" & ir("AGRSNART") & "|" & "ARTPADRE="
            End If

            Bot.Visible = False
            Acc = ""
            ' On the CAP-TAC screen an article only assigns its code and description to CODDAP and
            ' DESDAP. None of the colour, price or line actions of the other screens are added.
            If Pantalla = "CAP-TAC" Then

                Acc &= "(FUN-ASIGNACION=CODDAP|" & ir("CODART") & ")"
                Acc &= "(FUN-ASIGNACION=DESDAP|" & ir("DESART") & ")"

            Else
                ' Group articles (AGRSNART "T") copy the article fields and recolour their own
                ' button with codes 503 and 501. They end with an ARTGRUPO call carrying the
                ' article code, and get no price assignment.
                If ir("AGRSNART") = "T" Then
                    Acc &= "(FUN-TAC-BORCOL=ART)"
                    Acc &= "(FUN-ASIGNACION=CODDAC|" & ir("CODART") & ")"
                    Acc &= "(FUN-ASIGNACION=DESDAC|" & ir("DESART") & ")"
                    Acc &= "(FUN-ASIGNACION=FAMART|" & ir("FAMART") & ")"
                    Acc &= "(FUN-ASIGNACION=KOUDAC|" & ir("KOUART") & ")"
                    Acc &= "(FUN-ASIGNACION=PESART|" & ir("PESART") & ")"
                    Acc &= "(FUN-ASIGNACION=PE1ART|" & ir("PE1ART") & ")"
                    Acc &= "(FUN-ASIGNACION=GLOART|" & ir("GLOART") & ")"
                    Acc &= "(FUN-ASIGNACION=TE1ART|" & ir("TE1ART") & ")"
                    Acc &= "(FUN-ASIGNACION=AGRSNART|" & ir("AGRSNART") & ")"
                    Acc &= "(FUN-CCOLOR-BOT=ART" & Format(Familia, "0000000") & Format(FilDep, "00") & Format(ColDep, "00") & "|503" & "|501)"
                    Acc &= "(FUN-TPV-TACFUN=ARTGRUPO|" & ir("CODART") & ")"
                Else
                    ' Ordinary articles first clear the ART colouring, then assign code and
                    ' description before the price data.
                    Acc &= "(FUN-TAC-BORCOL=ART)"
                    Acc &= "(FUN-ASIGNACION=CODDAC|" & ir("CODART") & ")"
                    Acc &= "(FUN-ASIGNACION=DESDAC|" & ir("DESART") & ")"
                    ' With Glo_FrutasVerduras the six price assignments are replaced by one
                    ' FUN-TPV-FR-PRE call with the article code.
                    If Glo_FrutasVerduras Then
                        Acc &= "(FUN-TPV-FR-PRE=" & ir("CODART") & ")"
                    Else
                        Acc &= "(FUN-ASIGNACION=PV1ART|" & ir("PV1ART") & ")"
                        Acc &= "(FUN-ASIGNACION=PV2ART|" & ir("PV2ART") & ")"
                        Acc &= "(FUN-ASIGNACION=PV3ART|" & ir("PV3ART") & ")"
                        Acc &= "(FUN-ASIGNACION=PV4ART|" & ir("PV4ART") & ")"
                        Acc &= "(FUN-ASIGNACION=PV5ART|" & ir("PV5ART") & ")"
                        Acc &= "(FUN-ASIGNACION=PV6ART|" & ir("PV6ART") & ")"
                        Acc &= "(FUN-ASIGNACION=FAMART|" & ir("FAMART") & ")"
                        ' Each FUN-CONDVALORS entry pairs a test of @TARMESA with the PREDAC
                        ' assignment of the matching PVnART price, one for each of tariffs 1 to 6.
                        Acc &= "(FUN-CONDVALORS=(@TARMESA|=|1)|(FUN-ASIGNACION=PREDAC|" & ir("PV1ART") & ")|)"
                        Acc &= "(FUN-CONDVALORS=(@TARMESA|=|2)|(FUN-ASIGNACION=PREDAC|" & ir("PV2ART") & ")|)"
                        Acc &= "(FUN-CONDVALORS=(@TARMESA|=|3)|(FUN-ASIGNACION=PREDAC|" & ir("PV3ART") & ")|)"
                        Acc &= "(FUN-CONDVALORS=(@TARMESA|=|4)|(FUN-ASIGNACION=PREDAC|" & ir("PV4ART") & ")|)"
                        Acc &= "(FUN-CONDVALORS=(@TARMESA|=|5)|(FUN-ASIGNACION=PREDAC|" & ir("PV5ART") & ")|)"
                        Acc &= "(FUN-CONDVALORS=(@TARMESA|=|6)|(FUN-ASIGNACION=PREDAC|" & ir("PV6ART") & ")|)"
                    End If
                    Acc &= "(FUN-ASIGNACION=FAMART|" & ir("FAMART") & ")"
                    Acc &= "(FUN-ASIGNACION=KOUDAC|" & ir("KOUART") & ")"
                    Acc &= "(FUN-ASIGNACION=PESART|" & ir("PESART") & ")"
                    Acc &= "(FUN-ASIGNACION=PE1ART|" & ir("PE1ART") & ")"
                    Acc &= "(FUN-ASIGNACION=GLOART|" & ir("GLOART") & ")"
                    Acc &= "(FUN-ASIGNACION=TE1ART|" & ir("TE1ART") & ")"
                    Acc &= "(FUN-ASIGNACION=AGRSNART|" & ir("AGRSNART") & ")"
                    Acc &= "(BOT-DATOS)" ''PONER CUANDO ESTA GENERADA LA INFORMACION DEL BOTON
                    Acc &= "(BOT-VISOR)" ''PONER EN LOS BOTONES DEFINIDOS POR ADMINISTRACION 
                    Acc &= "(FUN-CCOLOR-BOT=ART" & Format(Familia, "0000000") & Format(FilDep, "00") & Format(ColDep, "00") & "|503" & "|501)"

                    ' When BALPCSIS is "B", the line action is replaced by OPERACION conditions
                    ' that can route through BOT-EMPLE. Otherwise FUN-TAC-LINDAC is appended.
                    If (Par("BALPCSIS") = "B") Then
                        Acc &= "(FUN-CONDVALORS=(@OPERACION|=|ELEGIR EMPLEADO PARA COBRAR)|(FUN-ASIGNACION=OPERACION|VENTAS)|)" &
                               "(FUN-CONDVALORS=(@OPERACION|<>|CONSULTA PRECIOS)|(BOT-EMPLE)|)" ''Cuando la BBDD de clientes es compartida, primero selecciona el emple
                    Else
                        Acc &= "(FUN-TAC-LINDAC=)"
                    End If
                    ' Child articles also append BOT-FAM13 to their action.
                    If ir.Table.Columns.IndexOf("ARTPADRE") <> -1 Then
                        If ir("ARTPADRE") <> "" Then
                            Acc &= "(BOT-FAM13)"
                        End If
                    End If
                End If
            End If
            Bot.Acc = Acc

            ' Each article's button index is also written to its ART row's IBOT.
            Añade_Boton(oldind_boton, Bot)

            IrsT = GridDs(Gi("FAM")).Tables(0).Select("CODFAM=" & Familia)
            If IrsT(0)("BOTARTINI") = 0 Then
                IrsT(0)("BOTARTINI") = oldind_boton
            End If
            IrsT(0)("BOTARTFIN") = oldind_boton
            ir("IBOT") = oldind_boton
        Next
        ' Family buttons use their own grid, starting at the origin from parameters 013/014. Cells
        ' are Col_Dep_x by Fil_Dep_x with the same gaps as the articles.
        FilDep = 1
        ColDep = 0
        Campo_ColCAC = Col_CesCli_i
        Campo_FilaCAC = Fil_CesCli_i

        '''''+++++++++++++++++++
        '''++++++ CONFI_TAC
        '''+++++++++++++++++++
        '''''''''''''''''''''''''''''''''''''''''''''''''
        ''''
        ''''                        FAMILIAS
        ''''
        '''''''''''''''''''''''''''''''''''''''''''''''''
        Texto("BOTINIFAM").Text = oldind_boton + 1
        ' A page holds Col_Categ_x*Fil_Categ_x - 2 families, two cells going to "-" and "+".
        ' Unlike the articles, ColDep here keeps counting across pages.
        For Each ir In GridDs(Gi("FAM")).Tables(0).Rows
            Version7.QuitarNulos(ir)
            ColDep = ColDep + 1
            ' Paging buttons are made in the loop only while more families remain after the
            ' current page. With 4x3 (10 per page) and 25 families, pages 1 and 2 pass (10<25,
            ' 20<25), while page 3 fails (30<25) and gets its pair after the loop.
            If FilDep * ((Fil_Categ_x * Col_Categ_x) - 2) < GridDs(Gi("FAM")).Tables(0).Rows.Count Then
                ' "-" comes at the first cell of the page's last row. With 4x3 that is family 9 =
                ' 0*10 + 4*2 + 1 on page 1 and family 19 on page 2. The cursor has just wrapped
                ' there, and it steps one cell right afterwards.
                If ColDep = (FilDep - 1) * ((Col_Categ_x * Fil_Categ_x) - 2) + (Col_Categ_x * (Fil_Categ_x - 1) + 1) Then
                    Bot = New MiButton
                    Bot.Nombre = "FAM-" & ColDep
                    Bot.Name = Bot.Nombre
                    Bot.Location = New System.Drawing.Point(Resolu(Campo_ColCAC + 1, "X", PantaOriginalX, PantaOriginalY, "BOTLOCATION"),
                                                        Resolu(Campo_FilaCAC + 1, "Y", PantaOriginalX, PantaOriginalY, "BOTLOCATION"))
                    Bot.Size = New System.Drawing.Size(Resolu(Col_Dep_x - 0, "X", PantaOriginalX, PantaOriginalY, "BOTSIZE"),
                                                        Resolu(Fil_Dep_x - 0, "Y", PantaOriginalX, PantaOriginalY, "BOTSIZE"))
                    Bot.Font = New System.Drawing.Font(Me.Font.Name, Me.Font.Size * 2, Drawing.FontStyle.Bold)
                    Bot.BackColor = Version7.MiColor(ConfigRuta)
                    Bot.ForeColor = Version7.MiColor("501")
                    Tab.TabPages(ContTab - 1).Controls.Add(Bot)
                    dc = New System.Data.DataColumn
                    dc.DataType = System.Type.GetType("System.String")
                    dc.ColumnName = Bot.Nombre
                    dc.Caption = Format(ContTab, "00") & formato(Tab.TabPages(ContTab - 1).Controls.IndexOf(Bot), "00000", 0)
                    Botones.Columns.Add(dc)

                    Bot.Caption = Campos_Caption(ContTab, Tab.TabPages(ContTab - 1).Controls.IndexOf(Bot))
                    Campo_ColCAC = Campo_ColCAC + Col_Dep_x + Col_Categ_i
                    ' Only page 1's "-" is visible (9 <= 12 in the 4x3 example); later pages' "-"
                    ' (19 > 12) start hidden.
                    If ColDep > Fil_Categ_x * Col_Categ_x Then
                        Bot.Visible = False
                    Else
                        Bot.Visible = True
                    End If
                    Bot.Text = "-"
                    Bot.Datos = "FAMPAG" & Format(FilDep, "00")
                    Acc = ""
                    Acc &= "(FUN-TAC-BORCOL=FAM)"
                    Acc &= "(FUN-TPV-TACFUN=FAMPAG" & Format(FilDep - 1, "00") & ")"
                    Bot.Acc = Acc
                    Añade_Boton(oldind_boton, Bot)
                    ' Page 1's "-" index is kept in oldind_elim. Its FAMPAG00 action is replaced
                    ' after the loop with a jump to the last page.
                    If FilDep - 1 = 0 Then
                        oldind_elim = oldind_boton
                    End If
                End If
                ' "+" is added when the first family of the next page arrives. With 4x3 that is
                ' family 11 = 1*10 + 1, after families 9 and 10 filled columns 2 and 3, so "+"
                ' lands in column 4.
                If ColDep = FilDep * ((Col_Categ_x * Fil_Categ_x) - 2) + 1 Then
                    Bot = New MiButton
                    Bot.Nombre = "FAM+" & ColDep
                    Bot.Name = Bot.Nombre
                    Bot.Location = New System.Drawing.Point(Resolu(Campo_ColCAC + 1, "X", PantaOriginalX, PantaOriginalY, "BOTLOCATION"),
                                                        Resolu(Campo_FilaCAC + 1, "Y", PantaOriginalX, PantaOriginalY, "BOTLOCATION"))
                    Bot.Size = New System.Drawing.Size(Resolu(Col_Dep_x - 0, "X", PantaOriginalX, PantaOriginalY, "BOTSIZE"),
                                                        Resolu(Fil_Dep_x - 0, "Y", PantaOriginalX, PantaOriginalY, "BOTSIZE"))
                    Bot.Font = New System.Drawing.Font(Me.Font.Name, Me.Font.Size * 2, Drawing.FontStyle.Bold)
                    Bot.BackColor = Version7.MiColor(ConfigRuta)
                    Bot.ForeColor = Version7.MiColor("501")
                    Tab.TabPages(ContTab - 1).Controls.Add(Bot)
                    dc = New System.Data.DataColumn

                    dc.DataType = System.Type.GetType("System.String")
                    dc.ColumnName = Bot.Nombre
                    dc.Caption = Format(ContTab, "00") & formato(Tab.TabPages(ContTab - 1).Controls.IndexOf(Bot), "00000", 0)
                    Botones.Columns.Add(dc)
                    Bot.Caption = Campos_Caption(ContTab, Tab.TabPages(ContTab - 1).Controls.IndexOf(Bot))
                    Bot.Text = "+"
                    Bot.Datos = "FAMPAG" & Format(FilDep, "00")
                    Acc = ""
                    Acc &= "(FUN-TAC-BORCOL=FAM)"
                    Acc &= "(FUN-TPV-TACFUN=FAMPAG" & Format(FilDep + 1, "00") & ")"
                    Bot.Acc = Acc
                    Añade_Boton(oldind_boton, Bot)
                    ' After "+", the cursor returns to the grid origin and the page number
                    ' advances, so the family that triggered "+" opens the new page.
                    Campo_ColCAC = Col_CesCli_i
                    Campo_FilaCAC = Fil_CesCli_i
                    FilDep = FilDep + 1
                End If
            End If
            ' On pages after the first, a cursor at the last row's first cell skips one cell to
            ' keep it for "-". Middle pages already moved the cursor when their "-" was placed, so
            ' in effect this applies on the last page.
            If FilDep > 1 And Campo_ColCAC = Col_CesCli_i And Campo_FilaCAC = Fil_CesCli_i + (Fil_Dep_x + Fil_Categ_i) * (Fil_Categ_x - 1) Then
                Campo_ColCAC = Campo_ColCAC + Col_Dep_x + Col_Categ_i
            End If
            Bot = New MiButton
            Bot.Nombre = "FAM" & Format(ColDep, "00")

            Bot.Name = Bot.Nombre
            Bot.Location = New System.Drawing.Point(Resolu(Campo_ColCAC, "X", PantaOriginalX, PantaOriginalY, "BOTLOCATION"),
                                                Resolu(Campo_FilaCAC, "Y", PantaOriginalX, PantaOriginalY, "BOTLOCATION"))
            Bot.Size = New System.Drawing.Size(Resolu(Col_Dep_x, "X", PantaOriginalX, PantaOriginalY, "BOTSIZE"),
                                                Resolu(Fil_Dep_x, "Y", PantaOriginalX, PantaOriginalY, "BOTSIZE"))
            ' Family and user buttons take colour code 561, and paging buttons take ConfigRuta's
            ' 512.
            Bot.BackColor = Version7.MiColor("561")
            Bot.ForeColor = Version7.MiColor("501")
            Tab.TabPages(ContTab - 1).Controls.Add(Bot)
            dc = New System.Data.DataColumn

            dc.DataType = System.Type.GetType("System.String")
            dc.ColumnName = Bot.Nombre
            dc.Caption = Format(ContTab, "00") & formato(Tab.TabPages(ContTab - 1).Controls.IndexOf(Bot), "00000", 0)
            Botones.Columns.Add(dc)
            Bot.Caption = Campos_Caption(ContTab, Tab.TabPages(ContTab - 1).Controls.IndexOf(Bot))
            Campo_ColCAC = Campo_ColCAC + Col_Dep_x + Col_Categ_i
            ' Adding 2 per earlier page turns the running count into a page position. Earlier
            ' pages used (FilDep-1)*(C*R-2) numbers, and adding 2*(FilDep-1) makes (FilDep-1)*C*R,
            ' a multiple of C. With 4x3 the 11th family gives (11+2) Mod 4 = 1, column 1.
            If ((ColDep + (FilDep - 1) * 2) Mod Col_Categ_x) = 0 Then
                Campo_ColCAC = Col_CesCli_i
                Campo_FilaCAC = Campo_FilaCAC + Fil_Dep_x + Fil_Categ_i
            End If
            ' Only page 1 families start visible; that flag is passed to the PictureBox further
            ' on.
            If FilDep > 1 Then
                Bot.Visible = False
            Else
                Bot.Visible = True
            End If
            Bot.Text = ir("NOMFAM")
            Bot.Datos = "FAMPAG" & Format(FilDep, "00")
            Bot.Def = ir("CODFAM")
            '''''+++++++++++++++++  IMAGENES
            indice_ima = indice_ima + 1

            ReDim Preserve MIma(indice_ima)
            ReDim Preserve IndexIma(indice_ima)
            MIma(indice_ima) = New PictureBox


            MIma(indice_ima).Location = Bot.Location
            MIma(indice_ima).Size = Bot.Size

            If Glo_Desarrollo Then
                ToolTip1.SetToolTip(MIma(indice_ima), Bot.Nombre)
            End If

            '''''''''''''''''''''''''''''''
            If ir("ISNFAM") <> "S" Or ImpDobleTac = "N" Then
                ImpreFamArt = "1"
                ir("ISNFAM") = "S"

                If Imagen Is Nothing Then
                    Imagen = Image.FromFile(Path.Combine(WsofysPath, "BpcBot01.png"))
                End If
                Dim MS As MemoryStream = New MemoryStream
                Imagen.Save(MS, Imaging.ImageFormat.Jpeg)
                Dim arrImage() As Byte = MS.ToArray()
                ir("IMAFAM") = arrImage

            Else
                ImpreFamArt = "2"
            End If
            '''''''''''''''''''''''''''''''
            MIma(indice_ima).Image = Datos.Convierte_Dato_Imagen(ir, "IMAFAM")
            MIma(indice_ima).Image = Datos_Imagen_Tpv(Pantalla, "FAM", MIma(indice_ima).Image, ir("CODFAM"), Mid(ir("NOMFAM"), 1, 20), 0, ImpreFamArt)
            MIma(indice_ima).SizeMode = PictureBoxSizeMode.StretchImage
            MIma(indice_ima).Location = Bot.Location
            MIma(indice_ima).Name = Bot.Nombre
            Tab.TabPages(ContTab - 1).Controls.Add(MIma(indice_ima))
            AddHandler MIma(indice_ima).Click, AddressOf Me.PictureBox_Click
            ' The PictureBox takes the visibility the button had, and the button itself is hidden,
            ' so on page 1 the family image is what shows.
            MIma(indice_ima).Visible = Bot.Visible
            Bot.Visible = False
            Bot.Datos = Bot.Datos & "|IMA" & Format(indice_ima, "000")
            Acc = ""
            Acc &= "(FUN-TAC-BORCOL=FAM)"
            ' Only the TPV-PED screen also clears TOTALCAN before the family is activated.
            If Pantalla = "TPV-PED" Then
                Acc &= "(FUN-ASIGNACION=TOTALCAN|)"
            End If
            Acc &= "(FUN-TPV-TACFUN=FAMACT|" & ir("CODFAM") & ")"
            Acc &= "(FUN-ASIGNACION=WFAM|" & ir("CODFAM") & ")"
            Acc &= "(FUN-CCOLOR-BOT=FAM" & Format(ColDep, "00") & "|503" & "|501)"
            Bot.Acc = Acc
            Añade_Boton(oldind_boton, Bot)
            ir("IBOT") = oldind_boton
        Next
        ' Runs only if paging happened. It builds the last page's pair at fixed bottom-left and
        ' bottom-right cells. With 25 families in 4x3, FilDep is 3: page 1's "-" becomes FAMPAG03,
        ' the last "-" goes to FAMPAG02 and the last "+" wraps to FAMPAG01.
        If FilDep > 1 Then
            ColDep = ColDep + 1
            MBot(oldind_elim).Acc = "(FUN-TAC-BORCOL=FAM)(FUN-TPV-TACFUN=FAMPAG" & Format(FilDep, "00") & ")"
            Bot = New MiButton
            Bot.Nombre = "FAM-" & ColDep
            '
            Bot.Name = Bot.Nombre
            Campo_ColCAC = Col_CesCli_i
            Campo_FilaCAC = Fil_CesCli_i + (Fil_Dep_x + Fil_Categ_i) * (Fil_Categ_x - 1)
            '
            Bot.Location = New System.Drawing.Point(Resolu(Campo_ColCAC + 1, "X", PantaOriginalX, PantaOriginalY, "BOTLOCATION"),
                                                Resolu(Campo_FilaCAC + 1, "Y", PantaOriginalX, PantaOriginalY, "BOTLOCATION"))
            Bot.Size = New System.Drawing.Size(Resolu(Col_Dep_x - 0, "X", PantaOriginalX, PantaOriginalY, "BOTSIZE"),
                                                Resolu(Fil_Dep_x - 0, "Y", PantaOriginalX, PantaOriginalY, "BOTSIZE"))
            Bot.Font = New System.Drawing.Font(Me.Font.Name, Me.Font.Size * 2, Drawing.FontStyle.Bold)
            Bot.BackColor = Version7.MiColor(ConfigRuta)
            Bot.ForeColor = Version7.MiColor("501")
            Tab.TabPages(ContTab - 1).Controls.Add(Bot)
            dc = New System.Data.DataColumn

            dc.DataType = System.Type.GetType("System.String")
            dc.ColumnName = Bot.Nombre
            dc.Caption = Format(ContTab, "00") & formato(Tab.TabPages(ContTab - 1).Controls.IndexOf(Bot), "00000", 0)
            Botones.Columns.Add(dc)

            Bot.Caption = Campos_Caption(ContTab, Tab.TabPages(ContTab - 1).Controls.IndexOf(Bot))
            Bot.Visible = False
            Bot.Text = "-"
            Bot.Datos = "FAMPAG" & Format(FilDep, "00")
            Acc = ""
            Acc &= "(FUN-TAC-BORCOL=FAM)"
            Acc &= "(FUN-TPV-TACFUN=FAMPAG" & Format(FilDep - 1, "00") & ")"
            Bot.Acc = Acc
            Añade_Boton(oldind_boton, Bot)
            ColDep = ColDep + 1
            Bot = New MiButton
            Bot.Nombre = "FAM+" & ColDep
            Bot.Name = Bot.Nombre
            ' The last page's "+" sits at the bottom-right cell, (columns - 1) cell widths plus
            ' gaps from the origin, and wraps to page 01.
            Campo_ColCAC = Col_CesCli_i + (Col_Dep_x + Col_Categ_i) * (Col_Categ_x - 1)
            Campo_FilaCAC = Fil_CesCli_i + (Fil_Dep_x + Fil_Categ_i) * (Fil_Categ_x - 1)
            Bot.Location = New System.Drawing.Point(Resolu(Campo_ColCAC + 1, "X", PantaOriginalX, PantaOriginalY, "BOTLOCATION"),
                                                Resolu(Campo_FilaCAC + 1, "Y", PantaOriginalX, PantaOriginalY, "BOTLOCATION"))
            Bot.Size = New System.Drawing.Size(Resolu(Col_Dep_x - 0, "X", PantaOriginalX, PantaOriginalY, "BOTSIZE"),
                                                Resolu(Fil_Dep_x - 0, "Y", PantaOriginalX, PantaOriginalY, "BOTSIZE"))
            Bot.Font = New System.Drawing.Font(Me.Font.Name, Me.Font.Size * 2, Drawing.FontStyle.Bold)
            Bot.BackColor = Version7.MiColor(ConfigRuta)
            Bot.ForeColor = Version7.MiColor("501")
            Tab.TabPages(ContTab - 1).Controls.Add(Bot)
            dc = New System.Data.DataColumn

            dc.DataType = System.Type.GetType("System.String")
            dc.ColumnName = Bot.Nombre
            dc.Caption = Format(ContTab, "00") & formato(Tab.TabPages(ContTab - 1).Controls.IndexOf(Bot), "00000", 0)
            Botones.Columns.Add(dc)

            Bot.Caption = Campos_Caption(ContTab, Tab.TabPages(ContTab - 1).Controls.IndexOf(Bot))
            Bot.Visible = False
            Bot.Text = "+"
            Bot.Datos = "FAMPAG" & Format(FilDep, "00")
            Acc = ""
            Acc &= "(FUN-TAC-BORCOL=FAM)"
            Acc &= "(FUN-TPV-TACFUN=FAMPAG" & Format(1, "00") & ")"
            Bot.Acc = Acc
            Añade_Boton(oldind_boton, Bot)
        End If
        ' The text fields bracket the family buttons: from the index after the last article button
        ' to the last family or paging button.
        Texto("BOTFINFAM").Text = oldind_boton

        FilDep = 1
        ColDep = 0
        ' User buttons use a third grid at LocX_Ini/LocY_Ini. The cells are ColumnaCAC by FilaCAC
        ' in Col_CesCli_x columns and Fil_CesCli_x rows, with the same gaps as the other grids.
        Campo_ColCAC = LocX_Ini
        Campo_FilaCAC = LocY_Ini '' Posiciona los USU de BOTINIUSU
        '''''++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        '''''++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++

        '''''++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        Texto("BOTINIUSU").Text = oldind_boton + 1
        ''''''' USUARIOS
        For Each ir In GridDs(Gi("USU")).Tables(0).Rows
            ColDep = ColDep + 1
            ' Same paging rule as the families, with Col_CesCli_x*Fil_CesCli_x - 2 users per page.
            ' User rows are not passed through QuitarNulos, and users get no PictureBox.
            If FilDep * ((Fil_CesCli_x * Col_CesCli_x) - 2) < GridDs(Gi("USU")).Tables(0).Rows.Count Then
                If ColDep = (FilDep - 1) * ((Col_CesCli_x * Fil_CesCli_x) - 2) + (Col_CesCli_x * (Fil_CesCli_x - 1) + 1) Then
                    Bot = New MiButton
                    Bot.Nombre = "USU-" & ColDep
                    Bot.Name = Bot.Nombre
                    ' Unlike the family pass, the user "-" is always put at the computed
                    ' bottom-left cell rather than at the running cursor. The cursor then steps
                    ' one cell right from there.
                    Campo_ColCAC = LocX_Ini
                    Campo_FilaCAC = LocY_Ini + (FilaCAC + Fil_Categ_i) * (Fil_CesCli_x - 1)
                    Bot.Location = New System.Drawing.Point(Resolu(Campo_ColCAC + 1, "X", PantaOriginalX, PantaOriginalY, "BOTLOCATION"),
                                                        Resolu(Campo_FilaCAC + 1, "Y", PantaOriginalX, PantaOriginalY, "BOTLOCATION"))
                    Bot.Size = New System.Drawing.Size(Resolu(ColumnaCAC - 0, "X", PantaOriginalX, PantaOriginalY, "BOTSIZE"),
                                                        Resolu(FilaCAC - 0, "Y", PantaOriginalX, PantaOriginalY, "BOTSIZE"))
                    Bot.Font = New System.Drawing.Font(Me.Font.Name, Me.Font.Size * 2, Drawing.FontStyle.Bold)
                    Bot.BackColor = Version7.MiColor(ConfigRuta)
                    Bot.ForeColor = Version7.MiColor("501")
                    Tab.TabPages(ContTab - 1).Controls.Add(Bot)
                    dc = New System.Data.DataColumn
                    dc.DataType = System.Type.GetType("System.String")
                    dc.ColumnName = Bot.Nombre
                    dc.Caption = Format(ContTab, "00") & formato(Tab.TabPages(ContTab - 1).Controls.IndexOf(Bot), "00000", 0)
                    Botones.Columns.Add(dc)

                    Bot.Caption = Campos_Caption(ContTab, Tab.TabPages(ContTab - 1).Controls.IndexOf(Bot))
                    Campo_ColCAC = Campo_ColCAC + ColumnaCAC + Col_Categ_i
                    If ColDep > Fil_CesCli_x * Col_CesCli_x Then
                        Bot.Visible = False
                    Else
                        Bot.Visible = True
                    End If
                    Bot.Text = "-"
                    Bot.Datos = "USUPAG" & Format(FilDep, "00")
                    Acc = ""
                    Acc &= "(FUN-TAC-BORCOL=USU)"
                    Acc &= "(FUN-TPV-TACFUN=USUPAG" & Format(FilDep - 1, "00") & ")"
                    Bot.Acc = Acc
                    Añade_Boton(oldind_boton, Bot)
                    If FilDep - 1 = 0 Then
                        oldind_elim = oldind_boton
                    End If
                End If
                ' "+" is likewise placed at the computed bottom-right cell. The cursor then resets
                ' to the origin for the next page.
                If ColDep = FilDep * ((Col_CesCli_x * Fil_CesCli_x) - 2) + 1 Then
                    Bot = New MiButton
                    Bot.Nombre = "USU+" & ColDep
                    Bot.Name = Bot.Nombre
                    Campo_ColCAC = LocX_Ini + (ColumnaCAC + Col_Categ_i) * (Col_CesCli_x - 1)
                    Campo_FilaCAC = LocY_Ini + (FilaCAC + Fil_Categ_i) * (Fil_CesCli_x - 1)
                    Bot.Location = New System.Drawing.Point(Resolu(Campo_ColCAC + 1, "X", PantaOriginalX, PantaOriginalY, "BOTLOCATION"),
                                                        Resolu(Campo_FilaCAC + 1, "Y", PantaOriginalX, PantaOriginalY, "BOTLOCATION"))
                    Bot.Size = New System.Drawing.Size(Resolu(ColumnaCAC - 0, "X", PantaOriginalX, PantaOriginalY, "BOTSIZE"),
                                                        Resolu(FilaCAC - 0, "Y", PantaOriginalX, PantaOriginalY, "BOTSIZE"))
                    Bot.Font = New System.Drawing.Font(Me.Font.Name, Me.Font.Size * 2, Drawing.FontStyle.Bold)
                    Bot.BackColor = Version7.MiColor(ConfigRuta)
                    Bot.ForeColor = Version7.MiColor("501")
                    Tab.TabPages(ContTab - 1).Controls.Add(Bot)
                    dc = New System.Data.DataColumn

                    dc.DataType = System.Type.GetType("System.String")
                    dc.ColumnName = Bot.Nombre
                    dc.Caption = Format(ContTab, "00") & formato(Tab.TabPages(ContTab - 1).Controls.IndexOf(Bot), "00000", 0)
                    Botones.Columns.Add(dc)
                    Bot.Caption = Campos_Caption(ContTab, Tab.TabPages(ContTab - 1).Controls.IndexOf(Bot))
                    Bot.Text = "+"
                    Bot.Datos = "USUPAG" & Format(FilDep, "00")
                    Acc = ""
                    Acc &= "(FUN-TAC-BORCOL=USU)"
                    Acc &= "(FUN-TPV-TACFUN=USUPAG" & Format(FilDep + 1, "00") & ")"
                    Bot.Acc = Acc
                    Añade_Boton(oldind_boton, Bot)
                    Campo_ColCAC = LocX_Ini
                    Campo_FilaCAC = LocY_Ini

                    FilDep = FilDep + 1
                End If
            End If

            ' On the last page a cursor at the bottom-left cell skips one cell, keeping it for the
            ' "-" added after the loop.
            If FilDep > 1 And Campo_ColCAC = LocX_Ini And Campo_FilaCAC = LocY_Ini + (FilaCAC + Fil_Categ_i) * (Fil_CesCli_x - 1) Then
                Campo_ColCAC = Campo_ColCAC + ColumnaCAC + Col_Categ_i
            End If
            Bot = New MiButton
            Bot.Nombre = "USU" & Format(ColDep, "00")
            Bot.Name = Bot.Nombre
            Bot.Location = New System.Drawing.Point(Resolu(Campo_ColCAC, "X", PantaOriginalX, PantaOriginalY, "BOTLOCATION"),
                                                Resolu(Campo_FilaCAC, "Y", PantaOriginalX, PantaOriginalY, "BOTLOCATION"))
            Bot.Size = New System.Drawing.Size(Resolu(ColumnaCAC, "X", PantaOriginalX, PantaOriginalY, "BOTSIZE"),
                                                Resolu(FilaCAC, "Y", PantaOriginalX, PantaOriginalY, "BOTSIZE"))
            Bot.BackColor = Version7.MiColor("561")
            Bot.ForeColor = Version7.MiColor("501")
            Tab.TabPages(ContTab - 1).Controls.Add(Bot)
            dc = New System.Data.DataColumn

            dc.DataType = System.Type.GetType("System.String")
            dc.ColumnName = Bot.Nombre
            dc.Caption = Format(ContTab, "00") & formato(Tab.TabPages(ContTab - 1).Controls.IndexOf(Bot), "00000", 0)
            Botones.Columns.Add(dc)
            Bot.Caption = Campos_Caption(ContTab, Tab.TabPages(ContTab - 1).Controls.IndexOf(Bot))
            Campo_ColCAC = Campo_ColCAC + ColumnaCAC + Col_Categ_i
            ' Same page-position arithmetic as the families: adding 2 per earlier page aligns the
            ' running count with columns of the current page.
            If ((ColDep + (FilDep - 1) * 2) Mod Col_CesCli_x) = 0 Then
                Campo_ColCAC = LocX_Ini
                Campo_FilaCAC = Campo_FilaCAC + FilaCAC + Fil_Categ_i
            End If
            If FilDep > 1 Then
                Bot.Visible = False
            Else
                Bot.Visible = True
            End If
            Bot.Text = ir("NOMUSU")
            Bot.Datos = "USUPAG" & Format(FilDep, "00")
            Bot.Def = ir("CODUSU")
            Acc = ""
            Acc &= "(FUN-TAC-BORCOL=USU)"
            ' Selecting a user clears USU colouring, assigns the user code as EMPCAC, the register
            ' Glo_Caja as CAJCAC, and the name. It then recolours its own button and calls
            ' BOT-SELEMP.
            Acc &= "(FUN-ASIGNACION=EMPCAC|" & ir("CODUSU") & ")"
            Acc &= "(FUN-ASIGNACION=CAJCAC|" & Glo_Caja & ")"
            Acc &= "(FUN-ASIGNACION=NOMUSU|" & ir("NOMUSU") & ")"
            Acc &= "(FUN-CCOLOR-BOT=USU" & Format(ColDep, "00") & "|503" & "|501)"
            Acc &= "(BOT-SELEMP)"
            ' With BALPCSIS "B", the query lists the user's documents in states O, N or Q on this
            ' register. TPVTACSIS "M" keeps those with a non-empty MESACAC, and any other value
            ' keeps those with an empty one.
            If Par("BALPCSIS") = "B" Then
                If Par("TPVTACSIS") = "M" Then
                    Acc &= "(FUN-ASIGNASELE=SELECT DOCCAC, TIPCAC, NUMCAC, EMPCAC, CLICAC FROM CAC WHERE EMPCAC = '@EMPCAC' AND ESTCAC IN ('O','N','Q') AND ISNULL(MESACAC,'') <> '' AND CAJCAC = " & Glo_Caja & "|DOCCAC|TIPCAC|NUMCAC|EMPCAC|CLICAC)"
                Else
                    Acc &= "(FUN-ASIGNASELE=SELECT DOCCAC, TIPCAC, NUMCAC, EMPCAC, CLICAC FROM CAC WHERE EMPCAC = '@EMPCAC' AND ESTCAC IN ('O','N','Q') AND ISNULL(MESACAC,'') = '' AND CAJCAC = " & Glo_Caja & "|DOCCAC|TIPCAC|NUMCAC|EMPCAC|CLICAC)"
                End If
                Acc &= "(FUN-CONDVALORS=(@OPERACION|<>|ELEGIR EMPLEADO PARA COBRAR)|(FUN-TAC-LINDAC=)|(BOT-IMPYCOB))"
            Else
                Acc &= "(FUN-ASIGNACION=OPERACION|VENTAS)"
                Acc &= "(FUN-ASIGNACION=CODDAC|)"
            End If
            Bot.Acc = Acc
            Añade_Boton(oldind_boton, Bot)
            ir("IBOT") = oldind_boton
        Next
        ' Finishes user paging like the families. Page 1's "-" (oldind_elim, reassigned in the
        ' user pass) jumps to the last page, and the last page gets "-" to the previous page and
        ' "+" wrapping to page 01.
        If FilDep > 1 Then
            MBot(oldind_elim).Acc = "(FUN-TAC-BORCOL=USU)(FUN-TPV-TACFUN=USUPAG" & Format(FilDep, "00") & ")"
            ColDep = ColDep + 1

            Bot = New MiButton
            Bot.Nombre = "USU-" & ColDep
            Bot.Name = Bot.Nombre
            Campo_ColCAC = LocX_Ini
            Campo_FilaCAC = LocY_Ini + (FilaCAC + Fil_Categ_i) * (Fil_CesCli_x - 1)
            Bot.Location = New System.Drawing.Point(Resolu(Campo_ColCAC + 1, "X", PantaOriginalX, PantaOriginalY, "BOTLOCATION"),
                                                Resolu(Campo_FilaCAC + 1, "Y", PantaOriginalX, PantaOriginalY, "BOTLOCATION"))
            Bot.Size = New System.Drawing.Size(Resolu(ColumnaCAC - 0, "X", PantaOriginalX, PantaOriginalY, "BOTSIZE"),
                                                Resolu(FilaCAC - 0, "Y", PantaOriginalX, PantaOriginalY, "BOTSIZE"))
            Bot.Font = New System.Drawing.Font(Me.Font.Name, Me.Font.Size * 2, Drawing.FontStyle.Bold)
            Bot.BackColor = Version7.MiColor(ConfigRuta)
            Bot.ForeColor = Version7.MiColor("501")
            Tab.TabPages(ContTab - 1).Controls.Add(Bot)
            dc = New System.Data.DataColumn

            dc.DataType = System.Type.GetType("System.String")
            dc.ColumnName = Bot.Nombre
            dc.Caption = Format(ContTab, "00") & formato(Tab.TabPages(ContTab - 1).Controls.IndexOf(Bot), "00000", 0)
            Botones.Columns.Add(dc)
            Bot.Caption = Campos_Caption(ContTab, Tab.TabPages(ContTab - 1).Controls.IndexOf(Bot))
            Bot.Visible = False
            Bot.Text = "-"
            Bot.Datos = "USUPAG" & Format(FilDep, "00")
            Acc = ""
            Acc &= "(FUN-TAC-BORCOL=USU)"
            Acc &= "(FUN-TPV-TACFUN=USUPAG" & Format(FilDep - 1, "00") & ")"
            Bot.Acc = Acc
            Añade_Boton(oldind_boton, Bot)
            ColDep = ColDep + 1
            Bot = New MiButton
            Bot.Nombre = "USU+" & ColDep
            Bot.Name = Bot.Nombre
            Campo_ColCAC = LocX_Ini + (ColumnaCAC + Col_Categ_i) * (Col_CesCli_x - 1)
            Campo_FilaCAC = LocY_Ini + (FilaCAC + Fil_Categ_i) * (Fil_CesCli_x - 1)
            Bot.Location = New System.Drawing.Point(Resolu(Campo_ColCAC + 1, "X", PantaOriginalX, PantaOriginalY, "BOTLOCATION"),
                                                Resolu(Campo_FilaCAC + 1, "Y", PantaOriginalX, PantaOriginalY, "BOTLOCATION"))
            Bot.Size = New System.Drawing.Size(Resolu(ColumnaCAC - 0, "X", PantaOriginalX, PantaOriginalY, "BOTSIZE"),
                                                Resolu(FilaCAC - 0, "Y", PantaOriginalX, PantaOriginalY, "BOTSIZE"))
            Bot.Font = New System.Drawing.Font(Me.Font.Name, Me.Font.Size * 2, Drawing.FontStyle.Bold)
            Bot.BackColor = Version7.MiColor(ConfigRuta)
            Bot.ForeColor = Version7.MiColor("501")
            Tab.TabPages(ContTab - 1).Controls.Add(Bot)
            dc = New System.Data.DataColumn

            dc.DataType = System.Type.GetType("System.String")
            dc.ColumnName = Bot.Nombre
            dc.Caption = Format(ContTab, "00") & formato(Tab.TabPages(ContTab - 1).Controls.IndexOf(Bot), "00000", 0)
            Botones.Columns.Add(dc)
            Bot.Caption = Campos_Caption(ContTab, Tab.TabPages(ContTab - 1).Controls.IndexOf(Bot))
            Bot.Visible = False
            Bot.Text = "+"
            Bot.Datos = "USUPAG" & Format(FilDep, "00")
            Acc = ""
            Acc &= "(FUN-TAC-BORCOL=USU)"
            Acc &= "(FUN-TPV-TACFUN=USUPAG" & Format(1, "00") & ")"
            Bot.Acc = Acc
            Añade_Boton(oldind_boton, Bot)

        End If
        ' BOTINIUSU and BOTFINUSU bracket the user buttons, paging buttons included.
        Texto("BOTFINUSU").Text = oldind_boton
    End Sub
End Class
