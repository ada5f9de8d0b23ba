Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Un paso de la cadena de versiones: marca VERSION con X y la versión actual, ejecuta los
    ''' cambios y anota la versión siguiente (la de MiVersion más uno, con Digitos cifras).
    ''' </summary>
    Private Sub Paso_Version(ByVal Digitos As Integer, ByVal ParamArray Cambios() As String)
        Dim Version_Nueva As String = Mid(MiVersion, 1, 2) & Format(Val(Mid(MiVersion, 3, Digitos)) + 1, StrDup(Digitos, "0"))
        Dim Cambio As String
        Sql_Valores("", "UPDATE VERSION SET VER = @P1", "X" & MiVersion)
        Depura("Actualizando versión " & MiVersion & " a " & Version_Nueva & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Version_Nueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next
        For Each Cambio In Cambios
            Sql(Arregla_Sql(Cambio), "", False, True)
        Next
        MiVersion = Version_Nueva
        Sql_Valores("", "UPDATE VERSION SET VER = @P1", Version_Nueva)
        Abriendo.Text = "Nueva versión " & Version_Nueva & " actualizada"
        Application.DoEvents()
    End Sub

    ' VEI.A_RUTVEI (ASOVEX): la versión 453 la quita y pone en su lugar A_RULVEI...A_RUDVEI, CHAR(2).
    ' Ningún paso entre la 139, que crea VEI, y la 453 la añade; de ellos faltaban los de 408 a 415.
    Public Sub Version_408_409()
        If Empresa("ASOVEX") Then Paso_Version(3, "ALTER TABLE VEI ADD A_RUTVEI CHAR(2)") Else Paso_Version(3)
    End Sub

    Public Sub Version_409_410()
        Paso_Version(3)
    End Sub

    Public Sub Version_410_411()
        Paso_Version(3)
    End Sub

    Public Sub Version_411_412()
        Paso_Version(3)
    End Sub

    Public Sub Version_412_413()
        Paso_Version(3)
    End Sub

    Public Sub Version_413_414()
        Paso_Version(3)
    End Sub

    Public Sub Version_414_415()
        Paso_Version(3)
    End Sub

    Public Sub Version_601_602()
        Paso_Version(3)
    End Sub

    Public Sub Version_602_603()
        Paso_Version(3)
    End Sub

    Public Sub Version_603_604()
        Paso_Version(3)
    End Sub

    Public Sub Version_604_605()
        Paso_Version(3)
    End Sub

    Public Sub Version_605_606()
        Paso_Version(3)
    End Sub

    Public Sub Version_606_607()
        Paso_Version(3)
    End Sub

    Public Sub Version_607_608()
        Paso_Version(3)
    End Sub

    Public Sub Version_608_609()
        Paso_Version(3)
    End Sub

    ' ETIEAN.TE2 y ETX.TE2ETX (segundo texto de etiqueta, como TE1 y TE1ETX): los usa la
    ' versión 967, que los quita.
    Public Sub Version_743_744()
        Paso_Version(3, "ALTER TABLE ETIEAN ADD TE2 VARCHAR(50)", "ALTER TABLE ETX ADD TE2ETX CHAR(20)")
    End Sub

    Public Sub Version_744_745()
        Paso_Version(3)
    End Sub

    Public Sub Version_745_746()
        Paso_Version(3)
    End Sub

    Public Sub Version_746_747()
        Paso_Version(3)
    End Sub

    Public Sub Version_747_748()
        Paso_Version(3)
    End Sub

    Public Sub Version_748_749()
        Paso_Version(3)
    End Sub

    Public Sub Version_749_750()
        Paso_Version(3)
    End Sub

    Public Sub Version_750_751()
        Paso_Version(3)
    End Sub

    Public Sub Version_751_752()
        Paso_Version(3)
    End Sub

    Public Sub Version_752_753()
        Paso_Version(3)
    End Sub

    Public Sub Version_753_754()
        Paso_Version(3)
    End Sub

    Public Sub Version_754_755()
        Paso_Version(3)
    End Sub

    ' Columnas que usa el programa y que ningún otro paso añade: BAL, WCFADPC y DPCPREP se crean en las
    ' versiones 764, 779 y 978 sin ellas, y después sólo faltaba este paso. PESBAL (pesaje U-PESBAL) y
    ' ULTTICBAL (tickets de Dibal), las de WCFADPC (fabricación de pedidos) y CA1DPCPREP y PE1DPCPREP
    ' (índice I_DPCPREP_ART de Tipos_Datos_Indices).
    Public Sub Version_1149_1150()
        Paso_Version(4, "ALTER TABLE BAL ADD PESBAL DECIMAL", "ALTER TABLE BAL ADD ULTTICBAL VARCHAR(50)",
                     "ALTER TABLE WCFADPC ADD PESWCFADPC DECIMAL", "ALTER TABLE WCFADPC ADD VOLWCFADPC DECIMAL",
                     "ALTER TABLE WCFADPC ADD TOTWCFADPC DECIMAL", "ALTER TABLE WCFADPC ADD SELWCFADPC CHAR(1)",
                     "ALTER TABLE DPCPREP ADD CA1DPCPREP DECIMAL", "ALTER TABLE DPCPREP ADD PE1DPCPREP DECIMAL")
    End Sub

End Class
