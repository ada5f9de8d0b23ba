' Upgrades the connected database by one version step during FR_INICIO startup. It derives the
' next version string from MiVersion and stamps the VERSION table with an X-prefixed marker. It
' then shows progress in the Abriendo label and sends a fixed list of SQL statements through
' Datos.Sql: seventy-six CAT rows with codes 18 to 93, then a rebuild of the FESTOPE column of
' OPE. Only after those statements does it write the new version to both MiVersion and the VERSION
' table, so the X marker stays in VER if the routine stops partway.
Imports System.Management
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Security.Cryptography
Imports Prinerex.Buscar_c
Imports System.Net.NetworkInformation
Imports System.Net.Mail
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Math
Imports System.Data.Common
Imports CrystalDecisions.Shared

Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Takes no parameters and reads and rewrites the shared MiVersion. The new number is derived
    ''' from MiVersion rather than fixed, so MiVersion must already hold the version this step is
    ''' meant to upgrade from.
    ''' </summary>
    Sub Version_514_515()
        Dim NuevaVersion As String
        Dim Cad As String
        Dim nSec As Integer

        ' Characters 3 to 5 of MiVersion are treated as a sequence number, and characters 1 and 2
        ' are kept unchanged as a prefix. For a five-character value ending in 514, Val gives 514,
        ' nSec becomes 515 and Format pads it back to three digits; an ending of 009 would become
        ' 010. Val stops at the first non-numeric character, so a non-digit in position 3 yields 0
        ' and a sequence of 001. A sequence of 999 becomes 1000, which makes the new string one
        ' character longer.
        nSec = Val(Mid(MiVersion, 3, 3)) + 1
        NuevaVersion = Mid(MiVersion, 1, 2) & Format(nSec, "000")
        ' The old value is kept but prefixed with X, so VER no longer matches any plain version
        ' string while the statements below run.
        Cad = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(Cad, "", False, True)

        ' The same message goes to Depura and, with a trailing request to wait, to the Abriendo
        ' label; both name the catalog held in Glo_Catalogo.
        Depura("Actualizando versión " & MiVersion & " a " & NuevaVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NuevaVersion & ". Espere..."

        ' The wait cursor plus DoEvents lets the label repaint before the long run of blocking
        ' statements; without the DoEvents call, the new text might not appear until the routine
        ' returns.
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        ' Only when Iniciando7 is True are failing statements skipped silently, so the upgrade
        ' carries on past an insert the database rejects or a drop of a column that is absent.
        ' When it is False no handler is set here, so an exception escaping Datos.Sql ends the
        ' routine with the X marker still in VERSION.
        If Iniciando7 = True Then On Error Resume Next
        ' Each code is sent as quoted two-digit text, one statement per row, in ascending order
        ' from 18 to 93 with no gaps. Nothing checks whether a code already exists, so running
        ' this step again issues every insert a second time.
        Cad = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('18', 'ADMINISTRACIÓN')"
        Datos.Sql(Cad, "", False, True)
        Cad = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('19', 'ADMINISTRACIÓN DE SISTEMA')"
        Datos.Sql(Cad, "", False, True)
        Cad = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('20', 'AGRICULTURA')"
        Datos.Sql(Cad, "", False, True)
        Cad = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('21', 'AGRÓNOMOS')"
        Datos.Sql(Cad, "", False, True)
        Cad = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('22', 'ALMACENAJE Y MANIPULACIÓN DE MATERIALES')"
        Datos.Sql(Cad, "", False, True)
        Cad = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('23', 'ANALISTA')"
        Datos.Sql(Cad, "", False, True)
        Cad = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('24', 'APAREJADOR-ARQUITECTO TÉCNICO')"
        Datos.Sql(Cad, "", False, True)
        Cad = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('25', 'AREA DIRECTIVA')"
        Datos.Sql(Cad, "", False, True)
        Cad = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('26', 'ARQUITECTO SUPERIOR')"
        Datos.Sql(Cad, "", False, True)
        Cad = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('27', 'ARTE')"
        Datos.Sql(Cad, "", False, True)
        Cad = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('28', 'ARTES GRÁFICAS')"
        Datos.Sql(Cad, "", False, True)
        Cad = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('29', 'AUXILIARES SANITARIOS')"
        Datos.Sql(Cad, "", False, True)
        Cad = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('30', 'BANCA')"
        Datos.Sql(Cad, "", False, True)
        Cad = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('31', 'CAMAREROS')"
        Datos.Sql(Cad, "", False, True)
        Cad = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('32', 'CAZA Y PESCA')"
        Datos.Sql(Cad, "", False, True)
        Cad = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('33', 'CIENCIAS')"
        Datos.Sql(Cad, "", False, True)
        Cad = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('34', 'COCINA Y PREPARACIÓN DE ALIMENTOS')"
        Datos.Sql(Cad, "", False, True)
        Cad = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('35', 'COMERCIAL / VENTAS')"
        Datos.Sql(Cad, "", False, True)
        Cad = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('36', 'COMPRAS')"
        Datos.Sql(Cad, "", False, True)
        Cad = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('37', 'CONSTRUCCIÓN - ACABADOS')"
        Datos.Sql(Cad, "", False, True)
        Cad = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('38', 'CONSTRUCCIÓN - OBRA')"
        Datos.Sql(Cad, "", False, True)
        Cad = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('39', 'CONSULTORÍA / ASESORÍA')"
        Datos.Sql(Cad, "", False, True)
        Cad = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('40', 'CONTABILIDAD')"
        Datos.Sql(Cad, "", False, True)
        Cad = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('41', 'CONTROL DE CALIDAD')"
        Datos.Sql(Cad, "", False, True)
        Cad = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('42', 'CUIDADO DE PERSONAS / CANGUROS')"
        Datos.Sql(Cad, "", False, True)
        Cad = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('43', 'CULTURA')"
        Datos.Sql(Cad, "", False, True)
        Cad = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('44', 'DELINEANTE')"
        Datos.Sql(Cad, "", False, True)
        Cad = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('45', 'DEPENDIENTES')"
        Datos.Sql(Cad, "", False, True)
        Cad = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('46', 'DEPORTES')"
        Datos.Sql(Cad, "", False, True)
        Cad = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('47', 'DERECHO / ASESORÍA LEGAL')"
        Datos.Sql(Cad, "", False, True)
        Cad = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('48', 'DESARROLLO DE CIRCUITOS')"
        Datos.Sql(Cad, "", False, True)
        Cad = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('49', 'DESARROLLO DE SOFTWARE')"
        Datos.Sql(Cad, "", False, True)
        Cad = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('50', 'DIRECTORES / JEFES /ENCARGADOS')"
        Datos.Sql(Cad, "", False, True)
        Cad = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('51', 'DISEÑO DE INTERIORES')"
        Datos.Sql(Cad, "", False, True)
        Cad = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('52', 'DISEÑO DE MODA')"
        Datos.Sql(Cad, "", False, True)
        Cad = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('53', 'DISEÑO GRÁFICO')"
        Datos.Sql(Cad, "", False, True)
        Cad = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('54', 'ENFERMERÍA')"
        Datos.Sql(Cad, "", False, True)
        Cad = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('55', 'ESTÉTICA')"
        Datos.Sql(Cad, "", False, True)
        Cad = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('56', 'FARMACIA')"
        Datos.Sql(Cad, "", False, True)
        Cad = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('57', 'FINANZAS')"
        Datos.Sql(Cad, "", False, True)
        Cad = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('58', 'FÍSICA')"
        Datos.Sql(Cad, "", False, True)
        Cad = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('59', 'FORMACIÓN DE PREESCOLAR, PRIMARIA Y SECUNDARIA')"
        Datos.Sql(Cad, "", False, True)
        Cad = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('60', 'FORMACIÓN SUPERIOR')"
        Datos.Sql(Cad, "", False, True)
        Cad = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('61', 'GANADERIA')"
        Datos.Sql(Cad, "", False, True)
        Cad = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('62', 'HOSTELERIA')"
        Datos.Sql(Cad, "", False, True)
        Cad = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('63', 'IMAGEN Y SONIDO')"
        Datos.Sql(Cad, "", False, True)
        Cad = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('64', 'INFORMÁTICA EN GENERAL')"
        Datos.Sql(Cad, "", False, True)
        Cad = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('65', 'INGENIERÍA INDUSTRIAL')"
        Datos.Sql(Cad, "", False, True)
        Cad = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('66', 'INGENIERÍA METALÚRGICA Y DE MATERIALES')"
        Datos.Sql(Cad, "", False, True)
        Cad = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('67', 'INGENIEROS OTROS')"
        Datos.Sql(Cad, "", False, True)
        Cad = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('68', 'INSTALACIONES / ELECTRICIDAD')"
        Datos.Sql(Cad, "", False, True)
        Cad = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('69', 'LIMPIEZA')"
        Datos.Sql(Cad, "", False, True)
        Cad = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('70', 'LOGÍSTICA Y DISTRIBUCIÓN')"
        Datos.Sql(Cad, "", False, True)
        Cad = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('71', 'MANTENIMIENTO DE INSTALACIONES')"
        Datos.Sql(Cad, "", False, True)
        Cad = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('72', 'MARKETING')"
        Datos.Sql(Cad, "", False, True)
        Cad = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('73', 'MANTENIMIENTO DE MAQUINARIA')"
        Datos.Sql(Cad, "", False, True)
        Cad = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('74', 'MECÁNICOS / PLANCHISTAS / OTROS')"
        Datos.Sql(Cad, "", False, True)
        Cad = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('75', 'MEDICINA - PROFESIONALES DE LA SALUD')"
        Datos.Sql(Cad, "", False, True)
        Cad = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('76', 'MENSAJERÍA')"
        Datos.Sql(Cad, "", False, True)
        Cad = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('77', 'MONTADORES Y FABRICANTES')"
        Datos.Sql(Cad, "", False, True)
        Cad = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('78', 'MUNDO DEL ESPECTÁCULO')"
        Datos.Sql(Cad, "", False, True)
        Cad = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('79', 'PELUQUERIA')"
        Datos.Sql(Cad, "", False, True)
        Cad = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('80', 'PUBLICIDAD')"
        Datos.Sql(Cad, "", False, True)
        Cad = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('81', 'RECURSOS HUMANOS')"
        Datos.Sql(Cad, "", False, True)
        Cad = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('82', 'RELACIONES PÚBLICAS')"
        Datos.Sql(Cad, "", False, True)
        Cad = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('83', 'SECRETARIADO')"
        Datos.Sql(Cad, "", False, True)
        Cad = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('84', 'SEGURIDAD / VIGILANCIA')"
        Datos.Sql(Cad, "", False, True)
        Cad = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('85', 'SEGUROS')"
        Datos.Sql(Cad, "", False, True)
        Cad = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('86', 'TELECOMUNICACIONES')"
        Datos.Sql(Cad, "", False, True)
        Cad = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('87', 'TELEMARKETING / TELEOPERADOR')"
        Datos.Sql(Cad, "", False, True)
        Cad = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('88', 'TURISMO')"
        Datos.Sql(Cad, "", False, True)
        Cad = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('89', 'VETERINARIA')"
        Datos.Sql(Cad, "", False, True)
        Cad = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('90', 'FONTANERIA')"
        Datos.Sql(Cad, "", False, True)
        Cad = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('91', 'ALBAÑILERIA')"
        Datos.Sql(Cad, "", False, True)
        Cad = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('92', 'PINTURA')"
        Datos.Sql(Cad, "", False, True)
        Cad = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('93', 'ELECTRICIDAD')"
        Datos.Sql(Cad, "", False, True)

        ' Dropping and re-adding FESTOPE leaves OPE with an INT column of that name whatever type
        ' it had before, but every value the column held is lost. The drop fails when the column
        ' does not exist yet, and that failure is only skipped when Iniciando7 is True.
        Cad = "ALTER TABLE OPE DROP COLUMN FESTOPE"
        Datos.Sql(Cad, "", False, True)
        Cad = "ALTER TABLE OPE ADD FESTOPE INT"
        ' Only the ADD statement passes through Arregla_Sql before it runs; the DROP above is sent
        ' exactly as written.
        Cad = Arregla_Sql(Cad)
        Datos.Sql(Cad, "", False, True)


        ' The in-memory MiVersion is updated first, then the table row is overwritten with the
        ' plain new value, which is the only point where the X marker is removed.
        MiVersion = NuevaVersion
        Cad = "UPDATE VERSION SET VER = '" & NuevaVersion & "'"
        Datos.Sql(Cad, "", False, True)
        ' Final status text, again followed by DoEvents so the label repaints at once.
        Abriendo.Text = "Nueva versión " & NuevaVersion & " actualizada"
        Application.DoEvents()

    End Sub

End Class
