Imports System.IO
Imports System.Resources

Partial Public Class FR_MANT
    Inherits System.Windows.Forms.Form

#Region "ICONOS DE LOS BOTONES"

    ' Iconos de los botones en base64 (los lee AddBotones). Vienen de FR_MANT.Iconos.resx.
    Private Shared T_abajo As String
    ''' <summary>
    ''' Each field stays Nothing until Carga_Iconos fills it. GetString returns Nothing for a name
    ''' the resource set lacks, so a missing icon leaves its field Nothing.
    ''' </summary>
    Private Shared T_ace As String
    Private Shared T_aceptarp As String
    Private Shared T_actualip As String
    Private Shared T_actualiz As String
    Private Shared T_alt As String
    Private Shared T_altasp As String
    Private Shared T_altd As String
    Private Shared T_ama As String
    Private Shared T_ant As String
    Private Shared T_arriba As String
    Private Shared T_ayu As String
    Private Shared T_baj As String
    Private Shared T_bajd As String
    Private Shared T_bus As String
    Private Shared T_buscarp As String
    Private Shared T_calcu As String
    Private Shared T_can As String
    Private Shared T_cancelap As String
    Private Shared T_canima As String
    Private Shared T_captura As String
    Private Shared T_codbar As String
    Private Shared T_con As String
    Private Shared T_conp As String
    Private Shared T_cop As String
    Private Shared T_des As String
    Private Shared T_email As String
    Private Shared T_env As String
    Private Shared T_excel As String
    Private Shared T_ficdoc As String
    Private Shared T_gps As String
    Private Shared T_gra As String
    Private Shared T_im1 As String
    Private Shared T_im2 As String
    Private Shared T_imagen As String
    Private Shared T_imagenes As String
    Private Shared T_imp As String
    Private Shared T_imprimip As String
    ''' <summary>
    ''' Carga_Iconos also uses this field as its already-loaded flag.
    ''' </summary>
    Private Shared T_Logo As String
    Private Shared T_mas As String
    Private Shared T_menos As String
    Private Shared T_mod As String
    Private Shared T_mtexto As String
    Private Shared T_pri As String
    Private Shared T_prid As String
    Private Shared T_roj As String
    Private Shared T_sal As String
    Private Shared T_sig As String
    Private Shared T_ult As String
    Private Shared T_ultd As String
    Private Shared T_ver As String
    Private Shared T_verima As String
    Private Shared T_word As String
    Private Shared T_YouTube As String

    ''' <summary>
    ''' Carga una vez los iconos de los botones desde los recursos del programa. Hay un solo juego
    ''' de iconos para los dos estilos de pantalla: los de Version11 tienen sus propios nombres
    ''' (T_altd, T_prid...), así que Estilo11 no cambia lo que se carga.
    ''' </summary>
    Private Shared Sub Carga_Iconos(ByVal Estilo11 As Boolean)
        Dim Nombre_Recurso As String = ""
        Dim Recursos As ResourceManager

        ' A filled T_Logo ends the call early. If the T_Logo resource is missing, the field stays
        ' Nothing and every call searches and loads all icons again.
        If T_Logo IsNot Nothing Then Exit Sub
        ' ResourceManager needs the base name, so ".resources" is cut off: "A.B.Iconos.resources"
        ' gives "A.B.Iconos". When several names match, the last one listed is used.
        For Each Nombre As String In GetType(FR_MANT).Assembly.GetManifestResourceNames()
            If Nombre.EndsWith(".Iconos.resources") Then Nombre_Recurso = Mid(Nombre, 1, Len(Nombre) - Len(".resources"))
        Next
        ' With no matching resource, every field stays Nothing and no error is raised. The next
        ' call searches again.
        If Nombre_Recurso = "" Then Exit Sub
        ' The manager looks up strings for the current UI culture and falls back to the neutral
        ' resources of this assembly.
        Recursos = New ResourceManager(Nombre_Recurso, GetType(FR_MANT).Assembly)

        ' Each field is read under its own name, so adding an icon needs both a new field and a
        ' matching GetString line here.
        T_abajo = Recursos.GetString("T_abajo")
        T_ace = Recursos.GetString("T_ace")
        T_aceptarp = Recursos.GetString("T_aceptarp")
        T_actualip = Recursos.GetString("T_actualip")
        T_actualiz = Recursos.GetString("T_actualiz")
        T_alt = Recursos.GetString("T_alt")
        T_altasp = Recursos.GetString("T_altasp")
        T_altd = Recursos.GetString("T_altd")
        T_ama = Recursos.GetString("T_ama")
        T_ant = Recursos.GetString("T_ant")
        T_arriba = Recursos.GetString("T_arriba")
        T_ayu = Recursos.GetString("T_ayu")
        T_baj = Recursos.GetString("T_baj")
        T_bajd = Recursos.GetString("T_bajd")
        T_bus = Recursos.GetString("T_bus")
        T_buscarp = Recursos.GetString("T_buscarp")
        T_calcu = Recursos.GetString("T_calcu")
        T_can = Recursos.GetString("T_can")
        T_cancelap = Recursos.GetString("T_cancelap")
        T_canima = Recursos.GetString("T_canima")
        T_captura = Recursos.GetString("T_captura")
        T_codbar = Recursos.GetString("T_codbar")
        T_con = Recursos.GetString("T_con")
        T_conp = Recursos.GetString("T_conp")
        T_cop = Recursos.GetString("T_cop")
        T_des = Recursos.GetString("T_des")
        T_email = Recursos.GetString("T_email")
        T_env = Recursos.GetString("T_env")
        T_excel = Recursos.GetString("T_excel")
        T_ficdoc = Recursos.GetString("T_ficdoc")
        T_gps = Recursos.GetString("T_gps")
        T_gra = Recursos.GetString("T_gra")
        T_im1 = Recursos.GetString("T_im1")
        T_im2 = Recursos.GetString("T_im2")
        T_imagen = Recursos.GetString("T_imagen")
        T_imagenes = Recursos.GetString("T_imagenes")
        T_imp = Recursos.GetString("T_imp")
        T_imprimip = Recursos.GetString("T_imprimip")
        T_Logo = Recursos.GetString("T_Logo")
        T_mas = Recursos.GetString("T_mas")
        T_menos = Recursos.GetString("T_menos")
        T_mod = Recursos.GetString("T_mod")
        T_mtexto = Recursos.GetString("T_mtexto")
        T_pri = Recursos.GetString("T_pri")
        T_prid = Recursos.GetString("T_prid")
        T_roj = Recursos.GetString("T_roj")
        T_sal = Recursos.GetString("T_sal")
        T_sig = Recursos.GetString("T_sig")
        T_ult = Recursos.GetString("T_ult")
        T_ultd = Recursos.GetString("T_ultd")
        T_ver = Recursos.GetString("T_ver")
        T_verima = Recursos.GetString("T_verima")
        T_word = Recursos.GetString("T_word")
        T_YouTube = Recursos.GetString("T_YouTube")
    End Sub

    ' La imagen que guarda el texto en base64.
    Private Shared Function Base64_Imagen(ByVal Base64 As String) As Image
        ' When Nada(Base64, False) is true, no image is built and Nothing is returned, so callers
        ' must handle a missing image.
        If Nada(Base64, False) Then Return Nothing
        ' Invalid base64 text makes Convert.FromBase64String throw a FormatException. The
        ' MemoryStream is not closed because the Image created from a stream needs it for its
        ' whole lifetime.
        Return Image.FromStream(New MemoryStream(Convert.FromBase64String(Base64)), True, False)
    End Function

#End Region

End Class
