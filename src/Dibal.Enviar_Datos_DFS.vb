Partial Module Dibal

    'Envia articulos Sqlsever a DFS MySQL
    Public Sub Enviar_Datos_DFS_MySQL(Servidor As String)

        Dim Dts As DataSet
        Dim CodArtMysql As String, Linea As String, Update As String

        'Primero actualizamos campo para introducir valor Numero
        Update = "UPDATE ART SET CO1ART = CAST(CODART AS INT) FROM ART WHERE ISNUMERIC(CODART) = 1 AND CODART <> '-' AND CODART NOT LIKE '%[^0-9]%' AND LEN(CODART) <= 9"
        ' Runs before anything is sent so CO1ART holds the integer value of each code made only of
        ' digits and at most nine characters long, e.g. CODART '000042' gives 42. Nine digits
        ' always fit in an INT, so the CAST cannot overflow. Other codes keep their CO1ART.
        Sql(Update, "", False, True)

        ' Copies remote sections into FAM. The LEFT JOIN with CODFAM IS NULL keeps only sections
        ' with no FAM row of the same code, so a rerun adds nothing twice. Section 0 and below is
        ' skipped.
        Dim Insert As String = "INSERT INTO FAM (CODFAM,NOMFAM) SELECT IdSeccion, NombreSeccion FROM OPENQUERY(" + Servidor + ", 'SELECT * from dat_seccion') LEFT OUTER JOIN FAM ON IdSeccion = CODFAM WHERE IdSeccion > 0 and CODFAM IS NULL"
        Sql(Insert, "", False, True)

        ' Counts the articles sent, in the order of the query below. The count becomes
        ' TeclaDirecta, so an article's key follows its place by family and then description.
        Dim Posicion As Integer = 0

        'Procesamos art
        Dim select_art As String = "SELECT * FROM ART WHERE ISNUMERIC(CODART) = 1 AND BLQART <> 'S' AND CODART <> '-' ORDER BY FAMART, DESART"

        Dts = Sel(select_art, "", "", False, False, "", "", False)

        For Each row As DataRow In Dts.Tables(0).Rows

            Posicion = Posicion + 1

            ' Asks the remote table whether the article id already exists. The answer chooses
            ' between the UPDATE and the INSERT below.
            CodArtMysql = "SELECT IdArticulo FROM OPENQUERY(" + Servidor + ", 'SELECT IdArticulo from dat_articulo WHERE IdArticulo = " & row("CODART") & "')"

            Dim Dts_ArtMysql = Sel(CodArtMysql, "", "", False, False, "", "", False)

            Dim TipoArticulo As String

            ' Unit articles (KOUART 'U') are sent as type 2 and all others as type 1.
            If row("KOUART") = "U" Then
                TipoArticulo = "2"
            Else
                TipoArticulo = "1"
            End If

            Dim Descripcion As String = row("DESART").ToString().Replace("'", "''")

            'Si existe el registro
            If Dts_ArtMysql.Tables(0).Rows.Count > 0 Then

                ' Builds the filter of the remote SELECT, so the UPDATE only reaches a row where
                ' price, description, section or key position differs. IdIVA is written but not
                ' compared. The description is escaped once more for nesting: O'B is O''B in
                ' Descripcion, becomes O''''B in the T-SQL text and reaches MySQL as 'O''B', which
                ' is O'B.
                Linea = "( PrecioConIVA <> " & Valor_Update(row("PV1ART"))
                Linea = Linea & " or  Descripcion <> ''" & Descripcion.Replace("\", "\\").Replace("'", "''") & "''"
                Linea = Linea & " or  IdSeccion <> " & row("FAMART")
                Linea = Linea & " or  TeclaDirecta <> " & Posicion
                Linea = Linea & ")"

                Update = "UPDATE OPENQUERY(" + Servidor + ", 'SELECT IdArticulo, PrecioConIVA, Descripcion, IdSeccion, IdIVA, TeclaDirecta from dat_articulo where IdArticulo = " & row("CODART") & " and " & Linea & " ') " &
                    " set PrecioConIVA = " & Valor_Update(row("PV1ART")) & ", IdSeccion = " & row("FAMART") & ", Descripcion = '" & Descripcion & "', IdIVA = " & row("IVAART") & ", TeclaDirecta = " & Posicion

                Sql(Update, "", False, True)

                'Sino existe registro lo insertamos
            Else

                ' New articles are inserted with user 'admindfs', operation 'M' and price factor
                ' 0.
                Insert = "INSERT OPENQUERY (" + Servidor + ", 'SELECT idArticulo, PrecioConIva, Descripcion, IdTipo, IdSeccion, IdIVA, TeclaDirecta, Usuario, Operacion, FactorPrecio FROM dat_articulo') " &
                    " VALUES (" & row("CODART") & "," & Valor_Update(row("PV1ART")) & ",'" & Descripcion & "'," & TipoArticulo & "," & row("FAMART") & ", " & row("IVAART") & ", " & Posicion & ", 'admindfs', 'M', 0 )"

                Sql(Insert, "", False, True)

            End If

        Next

        MsgBox("Envío realizado")

    End Sub

End Module
