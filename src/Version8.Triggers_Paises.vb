Imports System.Globalization

Partial Module Version8

    ''' <summary>
    ''' Desactiva (True) o vuelve a activar (False) los triggers y las restricciones de la base de
    ''' datos de la empresa alrededor de las actualizaciones masivas. Clave identifica el tramo en
    ''' la traza.
    ''' </summary>
    Public Sub Deshabilita_Tri_Res(Optional ByVal Clave As String = "#001#", Optional ByVal Deshabilita As Boolean = True)
        If Deshabilita Then Depura("Desactiva triggers y restricciones " & Clave, False) Else Depura("Activa triggers y restricciones " & Clave, False)
        Triggers(Not Deshabilita)
        Restricciones(Not Deshabilita)
    End Sub

    ''' <summary>
    ''' Llena la tabla PAI (CODPAI, código ISO de dos letras, y NOMPAI) con los países que conoce
    ''' el sistema, cada uno una vez.
    ''' </summary>
    Public Sub Paises()
        Dim Hechos As New Collection
        Dim Region As RegionInfo

        For Each Cultura As CultureInfo In CultureInfo.GetCultures(CultureTypes.SpecificCultures)
            Try
                Region = New RegionInfo(Cultura.Name)
            Catch ex As ArgumentException
                Continue For
            End Try
            If Len(Region.TwoLetterISORegionName) = 2 AndAlso Not Hechos.Contains(Region.TwoLetterISORegionName) Then
                Hechos.Add(Region.TwoLetterISORegionName, Region.TwoLetterISORegionName)
                Sql_Valores("", "INSERT INTO PAI (CODPAI, NOMPAI) VALUES (@P1, @P2)", UCase(Region.TwoLetterISORegionName), Mid(UCase(Region.DisplayName), 1, 50))
            End If
        Next
    End Sub

End Module
