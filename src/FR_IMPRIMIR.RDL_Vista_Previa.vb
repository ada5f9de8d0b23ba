Imports System.IO
Imports Microsoft.Reporting.WinForms

Partial Public Class FR_IMPRIMIR
	Inherits System.Windows.Forms.Form

	Private Sub RDL_Vista_Previa()
		Dim i As Integer
		Dim k As Integer
		Dim j As Integer
		Dim l As Integer
		Dim n As Integer
		Dim m As Integer
		Dim Datasource(0) As ReportDataSource
		Dim ds(0) As DataSet
		Dim Rows() As DataRow
		Dim Condiciones_Loc As String
		Dim Campos_View As String
		Dim Tablas_View As String
		Dim Joins_View As String
		Dim Comm_CommandText As String
		Dim View_Change_Aux As String

		Dim TextoTextos As String
		Dim NomText As String
		Dim TextoText As String

		Dim Archivo As String
		Dim Impresora_Loc As String

		Dim aux As String
		Dim c As String


		Archivo = Listado.Text				' para desarrollo provisional, hasta que tengamos interface

		View_Change_Aux = View_Change_Loc

		If InStr(Archivo, ".RDL") = 0 Then
			MsgBox("Este listado no está en formato DISEÑADOR DE INFORMES" & vbCrLf & vbCrLf & "Pinche en la pestaña Vista Previa CR")
			Exit Sub
		End If

		Comm_CommandText = ""
		Condiciones_Loc = ""
		i = Comun_Publico.RdlsRam_Cargado(Archivo)

		Comun_Publico.Rdls(i).Copias = Copias.Text
		Impresora_Loc = Impresora.Text

		Cr.Reset()
		Comun_Publico.Carga_Formulas_RDL(i, Formulas)

		Cr.LocalReport.LoadReportDefinition(New StringReader(Comun_Publico.Rdls(i).XmlRdl.OuterXml))

		Try
			If Cr.LocalReport.GetParameters().Count > 0 Then
				Dim campos() As String
				campos = Get_Campos(Quita_Parentesis(Formulas))

				For k = 0 To Cr.LocalReport.GetParameters().Count - 1
					For n = 1 To UBound(campos) Step 2
						If Cr.LocalReport.GetParameters().Item(k).Name = campos(n) Then
							Cr.LocalReport.SetParameters(New Microsoft.Reporting.WinForms.ReportParameter(Cr.LocalReport.GetParameters().Item(k).Name, campos(n + 1)))
						End If
					Next
				Next
			End If
		Catch ex As Exception
			MsgBox(ex.ToString)
		End Try

		Rows = Comun_Publico.Ds_Lis.Tables(0).Select("NOMCFGLIS = '" & Replace(Nombre_Fichero(Archivo), "'", "''") & "'")
		If Impresora_Loc <> "" Then
			Impresora_Loc = Cadena(Rows(0)("IMPCFGLIS"))
		End If

		' Si hay impresora, ajustamos el papel a ella, salvo que sea pdf, porque entonces no tiene papel,
		' y si no hubiese impresora con ese nombre, seguiría el que tenga por defecto, que normalmente
		' será A4, salvo que se cambie en la impresora

		If Impresora_Loc <> "" Then
			aux = Busca_Impresora(Impresora_Loc)
			Cr.PrinterSettings.PrinterName = aux
		End If

		Depura("VISTA PREVIA LISTADO RDL : " & Archivo & " Condiciones : " & Condicion_Documento_Vista_Previa, False)
		Depura("      IMPRESORA : " & Cr.PrinterSettings.PrinterName, False)
		If Not Glo_Desarrollo Then Depura("      PAPEL : " & Cr.PrinterSettings.DefaultPageSettings.ToString, False)

		RDL_Anterior_Vista_Previa.Visible = False
		RDL_Siguiente_Vista_Previa.Visible = False
		RDL_Primero_Vista_Previa.Visible = False
		RDL_Ultimo_Vista_Previa.Visible = False
		Rdl_Registro.Visible = False

		If Listado_Es_Xml(Archivo) Then

			If Ds_Comun Is Nothing Then
				MsgBox("No hay datos para el listado")
				Exit Sub
			Else
				If Ds_Comun.Tables.Count = 0 Then
					MsgBox("No hay datos para el listado")
					Exit Sub
				End If
			End If

			ReDim Datasource(0)
			Datasource(0) = New ReportDataSource
			Datasource(0).Value = Ds_Comun.Tables(0)
			Datasource(0).Name = "DataSet1"

			Cr.LocalReport.DataSources.Add(Datasource(0))

		Else
			ReDim Datasource(UBound(Comun_Publico.Rdls(i).TablasRdl))
			ReDim ds(UBound(Comun_Publico.Rdls(i).TablasRdl))
			For j = 1 To UBound(Comun_Publico.Rdls(i).TablasRdl)
				Dim Valores(-1) As Object

				If Not Nada(Condicion_Documento_Vista_Previa, False) Then
					Condiciones_Loc = Condicion_Documento_Vista_Previa
				Else
					Condiciones_Loc = Condiciones
				End If

				If Condiciones_Loc = "" Then
					Condiciones_Loc = "1>0"
				Else
					Condiciones_Loc = Condicion_Crystal_Sql(Condiciones_Loc)
				End If

				' aquí lo que hago es ver si la condición es por documento o por cliente.
				' si detecto que es por documento, cojo la primera doc, tip y num de esa condición
				' y la transformo en una condición para una sola página.

				' si si está exceptuado no lo tengo en cuenta
				' tampoco si el nombre del archivo tiene detrás "_E", ni "_R", ni "GR"

				c = Mid(Nombre_Fichero(Archivo), 1, 3)

				If InStr("CRC,CPC,CAC,CFC,CRP,CPP,CAP,CFP", c) > 0 And InStr(Archivo, "_E") = 0 And InStr(Archivo, "_R") = 0 And
						InStr(Archivo, "GR") = 0 And InStr(Archivo, "FALTAS") = 0 Then
					If Docs Is Nothing Then

						If Glo_Desarrollo Or Glo_DesarrolloBraletro Then
							Depura("##### Imprimiendo uno a uno porque parece ser una impresión de documentos... Si no se desea esto, hay que poner algo de esto en el nombre del listado : _E _R GR FALTAS #####", False)
						End If

						' al filtrar no me trap el documento como sería normal
						' ya que si no se ha ha marcado ningún registro, sacaría el documento inicial
						' mientras que si se llega a marcar uno, sacaría sólo el marcado, y yo quería que siempre sacase los
						' marcados. Es decir, que si no hay ninguno marcado que los saque todos, y si hay más de uno marcado
						' que los saque todos los marcados

						Docs = Datos.Sel("SELECT DISTINCT DOC" & c & ",TIP" & c & ",NUM" & c & " FROM " & Comun_Publico.Rdls(i).TablasRdl(j) & " " &
										 Comun_Publico.Rdls(i).JoinsRdl(j) & " WHERE " & Condiciones_Loc, "", "", False, False, "", "", False)

						If Docs.Tables(0).Rows.Count > 1 Then
							iDoc = 0
							Doc = Docs.Tables(0).Rows(iDoc)
						End If

					End If
				Else
					Docs = Nothing
					Doc = Nothing
				End If

				If Not Doc Is Nothing Then
					Condiciones_Loc = "DOC" & c & "='" & Replace(Doc("DOC" & c).ToString, "'", "''") & "' AND TIP" & c & "='" & Replace(Doc("TIP" & c).ToString, "'", "''") & "' AND NUM" & c & "=" & Doc("NUM" & c)
					RDL_Anterior_Vista_Previa.Visible = True
					RDL_Siguiente_Vista_Previa.Visible = True
					RDL_Primero_Vista_Previa.Visible = True
					RDL_Ultimo_Vista_Previa.Visible = True
					Rdl_Registro.Visible = True
					Rdl_Registro.Text = "Vista " & (iDoc + 1) & " de " & Docs.Tables(0).Rows.Count
				End If

				If InStr(Condiciones_Loc, "{") > 0 And InStr(Condiciones_Loc, "}") > 0 Then
					Condiciones_Loc = Condicion_Crystal_Sql(Condiciones_Loc)
				End If

				' Si el listado tiene views del comparativo de ventas, las sustituyo por view que haga el comparativo de datos, pues
				' son views distintas las que se usan en la mayor parte de los listados frente a esta otra que tiene un campo más
				' que es el ejercicio anterior. En el view_change vienen una sentencia de sustitución de nombre de view

				If InStr(Archivo, "\L11_") > 0 Or InStr(Archivo, "\L12_") > 0 Then

					Campos_View = ""
					Tablas_View = ""
					Joins_View = ""
					' Para esta empresa era necesario hacer el replace de LOTPROARAL12
					If Empresa("FENVILIA") Then
						Condiciones_Loc = Replace(Condiciones_Loc, "LOTPROARAL12", "LOTPROARA")
					End If
					CamposSel_View_Change(Archivo, Condiciones_Loc, Tablas_View, Comun_Publico.Rdls(i).CamposRdl(j), Campos_View, Comun_Publico.Rdls(i).TablasRdl(j) & " " & Comun_Publico.Rdls(i).JoinsRdl(j), Joins_View, View_Change_Aux)
				Else
					' las tablas con su joins y demás ya incluide aquí lo del view normal sin comparativo

					Campos_View = Comun_Publico.Rdls(i).CamposRdl(j)
					Joins_View = (Comun_Publico.Rdls(i).TablasRdl(j) & " " & Comun_Publico.Rdls(i).JoinsRdl(j))
					Tablas_View = Condiciones_Loc
				End If

				' aqui en modo windows minueto portat de win_crystalv2
				' Cargamos el select (CommandText) del correspondiente dataset del RDL
				' Con cuidado, que no se interpreten lso @ que lleven parámetros, y se confundan con los @ de las tablas temporales y del SET @TXT
				' pues hay que interpretarlos
				If InStr(UCase(Comun_Publico.Rdls(i).ComandTextRdl(j)), "SET @TXT_") > 0 Then

					If InStr(UCase(Comun_Publico.Rdls(i).ComandTextRdl(j)), "SET @TXT_") > 0 Then

						Comm_CommandText = Comun_Publico.Rdls(i).ComandTextRdl(j)
						n = Len(Comm_CommandText)

						For k = 1 To n
							If UCase(Mid(Comm_CommandText, k, 9)) = "SET @TXT_" Then

								l = InStr(k, Comm_CommandText, vbCr)
								aux = Mid(Comm_CommandText, k, l - k)

								m = InStr(aux, "@TXT")
								l = InStr(aux, "=")
								NomText = Cadena(Mid(aux, m + 5, l - m - 6))
								m = InStr(aux, "'")
								l = InStr(m + 1, aux, "'")
								TextoText = Mid(aux, m + 1, l - m - 1)

								TextoTextos = Forms(Comm_PantallaTextosListado).Panta.TextoText(NomText)
								Añade_Valor(Valores, TextoTextos)

								Comm_CommandText = Replace(Comm_CommandText, aux,
																						Replace(aux, "'" & TextoText & "'", "@P" & (UBound(Valores) + 1)))
							End If
						Next

					End If

				Else

					' Y aquí debe haber un tema que por qué no se ejecutaría lo anterior
					' y lo de los textos se hace en procesa command (???)

					If Comun_Publico.Rdls(i).Hay_WHERE(j) Then
						Tablas_View = Comun_Publico.Rdls(i).WhereRdl(j) & " AND " & Tablas_View
					End If

					If Not Comun_Publico.Rdls(i).Hay_WHERE(j) And Nada(Joins_View, False) And
						InStr(UCase(Comun_Publico.Rdls(i).ComandTextRdl(j)), "/*JALMERA_001*/") = 0 And
						InStr(UCase(Comun_Publico.Rdls(i).ComandTextRdl(j)), "/*JALMERA_002*/") = 0 Then
						If Glo_Desarrollo Or Glo_DesarrolloBraletro Then
							MsgBox("AVISO: Definición incorrecta del listado " & Listado.Text & vbCrLf & vbCrLf &
										 "Comprueba que los nombres son DataSource1 y DataSet1")
						Else
							MsgBox("AVISO: Definición incorrecta del listado " & Listado.Text)
						End If
						Exit Sub
					End If

					If InStr(UCase(Comun_Publico.Rdls(i).ComandTextRdl(j)), "/*JALMERA_001*/") = 0 And
							InStr(UCase(Comun_Publico.Rdls(i).ComandTextRdl(j)), "/*JALMERA_002*/") = 0 Then
						Comm_CommandText = "SELECT " & Campos_View & " FROM " & Sustituye_Tablas(Joins_View) & " WHERE " & Tablas_View & " " & Comun_Publico.Rdls(i).Group_Order(j)
					Else
						Comm_CommandText = Comun_Publico.Rdls(i).ComandTextRdl(j)
					End If

				End If

				'  Y esta es la sintaxis para el caso en que se traspasen las tablas a otro esquema,
				'  es decir, aún sin ser db separadas se envían intactas
				'  al SQL sin separarlas, pero en este caso, van sin esquema delante. Ya se alteran en el where.

				If InStr(UCase(Comun_Publico.Rdls(i).ComandTextRdl(j)), "/*JALMERA_002*/") > 0 Then
					Comm_CommandText = Comm_CommandText & " WHERE " & Tablas_View
				End If

				' Esto es debido a que en algunos listados los camposRDL son todos los campos de la tabla CLI
				' y la HCLI tiene muchos, y como vienen concatenados salen incompatibles.
				If InStr(UCase(Comm_CommandText), "CLI.OBSHCLI") > 0 Then
					Comm_CommandText = Replace(Comm_CommandText, "HCLI.OBSHCLI", "CAST(HCLI.OBSHCLI AS VARCHAR(8000))")
				End If

				' Corrige las sentencias escritas como SALECT
				Comm_CommandText = Replace(Comm_CommandText, "SALECT", "SELECT")

				' Los textos de la pantalla van como parámetros; las comillas dobles del listado pasan a simples, como en Datos.Sel
				ds(j) = If(UBound(Valores) < 0, Datos.Sel(Comm_CommandText, "", "", False, False, "", "", False), Sel_Valores("", Replace(Comm_CommandText, """", "'"), Valores))

				If InStr(Archivo, "_MARC.RDL") > 0 Then
					Datos.Sql("UPDATE CLI SET MARCADOCLI = 'N' WHERE ISNULL(MARCADOCLI,'') <> '' OR MARCADOCLI IS NULL", "", False, True)
					For Each Roww As DataRow In ds(j).Tables(0).Rows
						Datos.Sql("UPDATE CLI SET MARCADOCLI = 'S' WHERE CODCLI = " & Roww("CODCLI") & " AND MARCADOCLI <> 'S'", "", False, True)
					Next
					MsgBox("Se han marcado " & Datos.Sel("SELECT COUNT(*) FROM CLI WHERE MARCADOCLI = 'S'", "", "", False, False, "", "", False).Tables(0).Rows(0).Item(0) & " registros para seleccionar desde la pantalla de clientes")
				End If

				If InStr(Archivo, "_MARP.RDL") > 0 Then
					Datos.Sql("UPDATE PRO SET MARCADOPRO = 'N' WHERE ISNULL(MARCADOPRO,'') <> '' OR MARCADOPRO IS NULL", "", False, True)
					For Each Roww As DataRow In ds(j).Tables(0).Rows
						Datos.Sql("UPDATE PRO SET MARCADOPRO = 'S' WHERE CODPRO = " & Roww("CODPRO") & " AND MARCADOPRO <> 'S'", "", False, True)
					Next
					MsgBox("Se han marcado " & Datos.Sel("SELECT COUNT(*) FROM PRO WHERE MARCADOPRO = 'S'", "", "", False, False, "", "", False).Tables(0).Rows(0).Item(0) & " registros para seleccionar desde la pantalla de proveedores")
				End If

				Datasource(j) = New ReportDataSource

				If ds(j).Tables.Count <> 0 Then

					Datasource(j).Value = ds(j).Tables(0)
					Datasource(j).Name = "DataSet" & j

					Cr.LocalReport.DataSources.Add(Datasource(j))

					If InStr(Archivo, "CAC_TIC") > 0 Then
						Arreglos_Rdl(ds(1).Tables(0).Rows.Count, i)
						Cr.LocalReport.LoadReportDefinition(New StringReader(Comun_Publico.Rdls(i).XmlRdl.OuterXml))
					End If

				End If

			Next
		End If

		If Par("VISTARDL") = "2" Then
			Cr.SetDisplayMode(Microsoft.Reporting.WinForms.DisplayMode.Normal)
		Else
			Cr.SetDisplayMode(Microsoft.Reporting.WinForms.DisplayMode.PrintLayout)
		End If
		Cr.ZoomMode = Microsoft.Reporting.WinForms.ZoomMode.FullPage
		Cr.RefreshReport()

	End Sub


	Private Sub RDL_Anterior_Vista_Previa_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RDL_Anterior_Vista_Previa.Click
		If iDoc > 0 Then
			iDoc = iDoc - 1
		End If
		Doc = Docs.Tables(0).Rows(iDoc)
		Call RDL_Vista_Previa()
	End Sub


	Private Sub RDL_Siguiente_Vista_Previa_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RDL_Siguiente_Vista_Previa.Click
		If iDoc < Docs.Tables(0).Rows.Count - 1 Then
			iDoc = iDoc + 1
		End If
		Doc = Docs.Tables(0).Rows(iDoc)
		Call RDL_Vista_Previa()
	End Sub

	Private Sub RDL_Primero_Vista_Previa_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RDL_Primero_Vista_Previa.Click
		iDoc = 0
		Doc = Docs.Tables(0).Rows(iDoc)
		Call RDL_Vista_Previa()
	End Sub

	Private Sub RDL_Ultimo_Vista_Previa_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RDL_Ultimo_Vista_Previa.Click
		iDoc = Docs.Tables(0).Rows.Count - 1
		Doc = Docs.Tables(0).Rows(iDoc)
		Call RDL_Vista_Previa()
	End Sub

	Private Sub Vista_Previa_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Vista_Previa.Click
		If InStr(Listado.Text, "RPT") <> 0 Then
			Tab1.SelectedIndex = 1
		Else
			Tab1.SelectedIndex = 2
		End If
	End Sub

	Private Sub Poner_Fic_Exportar()
		Dim Dir As String

		Dir = Par("EXPORTDIR")
		Dir = Replace(Dir, "!DIR", Glo_Path)
		If Len(Dir) > 0 AndAlso Mid(Dir, Len(Dir), 1) = "\" Then
			Dir = Mid(Dir, 1, Len(Dir) - 1)
		End If
		If Dir = "ftp" Then
			Dir = Glo_Path & "EXPORT"
			If Not Existe_dir(Dir, False) Then
				MkDir(Dir)
			End If
		End If
		If Not Nada(Dir, False) Then
			If Not Existe_dir(Dir, False) Then
				If Not Glo_Desarrollo And Not Glo_DesarrolloBraletro Then
					MkDir(Dir)
				Else
					If MsgBoxResult.Yes = MsgBox("AVISO: No existe la carpeta " & Dir &
												 vbCrLf & "¿Deseas crearla ahora?", MsgBoxStyle.YesNo) Then
						MkDir(Dir)
					End If
					If Not Existe_dir(Dir, False) Then
						MsgBox("AVISO: No existe la carpeta " & Dir & vbCrLf &
									   "NO SE PUDO CREAR AUTOMATICAMENTE" & vbCrLf &
									   "Cambie el parámetro EXPORTDIR")
					End If
				End If
			End If
		End If

		Fic_Exportar.Text = Dir & "\" & Replace(Replace(Nombre_Fichero(Listado.Text), ".RPT", ""), "#", "")

		If Par("EXPORTDIR") = "ftp" Then
			Fic_Exportar.Text = Fic_Exportar.Text & "_" & Format(Now, "yyyyMMddHHmmss")
		End If

		If Empresa("PELVIVIA") Then
			If InStr(Fic_Exportar.Text, "CDCF_010") > 0 Then
				Fic_Exportar.Text = Replace(Fic_Exportar.Text, "CDCF_010", "FACTURA_" & Mid(Condiciones_Glo, Len(Condiciones_Glo) - 5, 5))
			End If
		End If

		If Glo_Desarrollo Or Glo_DesarrolloBraletro Then
			TxtCondiciones.Text = Condiciones_Glo
			TxtFormulas.Text = Formulas
		End If

		'meto en las fórmulas para este usuario que obligue a poner la primera página en la cabecera
		If Empresa("CCH0") And Glo_Usu = "USU01" Then
			If InStr(TxtFormulas.Text, "PAGINAINI") = 0 Then
				If Not Nada(TxtFormulas.Text, False) Then
					TxtFormulas.Text = "(" & Quita_Parentesis(TxtFormulas.Text) & "|PAGINAINI|1)"
				Else
					TxtFormulas.Text = "(" & Quita_Parentesis(TxtFormulas.Text) & "PAGINAINI|1)"
				End If
			End If
		End If

	End Sub

	Private Sub TextosS_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextosS.CheckedChanged
		LLena_Formulas()
	End Sub

	Private Sub TextosN_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextosN.CheckedChanged
		LLena_Formulas()
	End Sub


	Private Sub Filtro_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Filtro.TextChanged

		If Filtro.Text <> "Filtro" Then

			TabPage1.Controls.Remove(Listados)
			Listados = New DataGrid
			Crea_Lista()

			ListadosTabla = New DataTable
			Refresca_Lista()

			If Listados.CurrentRowIndex <> -1 Then
				Listado.Text = CStr(Listados(0, Listados.CurrentRowIndex))
				Listado.Text = Cadena(Listados(Listados.CurrentRowIndex, 0))
				Listado.Text = Replace(Listado.Text, " #", "")

				Impresora.Text = Cadena(Listados(Listados.CurrentRowIndex, 2))
				Dim aux As String
				aux = Cadena(Listados(Listados.CurrentRowIndex, 3))
				Actualiza_Condiciones(aux)

			Else
				Listado.Text = ""
			End If

		End If

	End Sub

End Class
