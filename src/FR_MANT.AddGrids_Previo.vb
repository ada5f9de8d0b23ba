' Builds the per-grid state of the form, with one grid for each row of DsLIS's first table whose
' FRMLIS equals Pantalla, and sizes and fills every parallel array for those grids.
Partial Public Class FR_MANT
    Inherits System.Windows.Forms.Form
    'Propiedades de los Grids

    Private Sub AddGrids_Previo()
        Dim oFila() As DataRow
        Dim i As Int16

        oFila = DsLIS.Tables(0).Select("FRMLIS = '" & Pantalla & "'", "TABLIS,ORDLIS")

        ' With no matching rows, UBound gives -1, so Tot_Grids is 0 and neither loop runs.
        Tot_Grids = UBound(oFila) + 1

        ' Slot 0 goes unused, so three matching rows fill slots 1 to 3, and grid i reads row i-1.
        ReDim Campos_Grid(Tot_Grids), GridDs(Tot_Grids), Ultima_Row_Grid(Tot_Grids), Posicion_Row_Grid(Tot_Grids)

        For i = 1 To Tot_Grids
            Posicion_Row_Grid(i) = 0
        Next i

        ReDim Grid_Modif(Tot_Grids), Grid_Insert(Tot_Grids), Grid_Editable(Tot_Grids), Grid_Borrable(Tot_Grids), Grid_Busqueda(Tot_Grids), Ultimo_Campo_Clave_Grid(Tot_Grids), Grid(Tot_Grids)
        For i = 1 To Tot_Grids
            Campos_Grid(i) = New DataTable("CAMPOS")
            Gi.Add(i, oFila(i - 1).Item("NOMLIS"))
            GridDs(i) = New DataSet
            Ultima_Row_Grid(i) = -1
            'Propiedades de los Grids
            Grid(i) = New MiDataGrid
            Grid(i).Nombre = oFila(i - 1).Item("NOMLIS")
            Grid(i).Fic = Cadena(oFila(i - 1).Item("FICLIS"))
        Next i
    End Sub
End Class
