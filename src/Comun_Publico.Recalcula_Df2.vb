Imports System.Data.Sql
Imports System.Data.SqlClient
Imports System.Data.SqlDbType
Imports System.Security.Cryptography
Imports System.Runtime.InteropServices
Imports Gma.QrCodeNet.Encoding
Imports Gma.QrCodeNet.Encoding.Windows.Render
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Net.Mail
Imports System.Xml
Imports Microsoft.PointOfService
Imports System.Security.Permissions
Partial Module Comun_Publico

    ''' <summary>
    ''' Rebuilds DF2 for every CFA invoice whose FECCFA falls between Fecini and Fecfin. Each
    ''' invoice is switched to 'P' while it is recalculated, then given back the ESTCFA read before
    ''' the loop.
    ''' </summary>
    Public Sub Recalcula_Df2(ByVal Fecini As String, ByVal Fecfin As String)
        'SI ME VINIERAN FLETES O DESCRIPCIONES DE PARTES, DE MOMENTO NO LO CONTROLO
        Dim Sq As String


        ' All breakdowns in the range are deleted first, using the same date filter as the select
        ' below, so each invoice is rebuilt from empty.
        Sq = "DELETE D FROM DF2 D INNER JOIN CFA ON DOCDF2 = DOCCFA AND TIPDF2 = TIPCFA AND CFADF2 = NUMCFA WHERE " & Quita_and(Construct(Fecini & ":" & Fecfin, "FECCFA", "F", False))
        Datos.Sql(Sq, "", False, True)

        ' ESTCFA is read here, before any update, so the original status survives the 'P' marking.
        ' Invoices are handled in HORCFA order.
        Sq = "SELECT DOCCFA, TIPCFA, NUMCFA, ORICFA, CLICFA, ESTCFA FROM CFA WHERE " & Quita_and(Construct(Fecini & ":" & Fecfin, "FECCFA", "F", False)) & " ORDER BY HORCFA"
        Dim Ds As DataSet
        Dim Dr As DataRow


        Ds = Datos.Sel(Sq, "", "", False, False, "", "", False)
        For Each Dr In Ds.Tables(0).Rows
            'pongo la factura en estado PENDIENTE PARA LA RECALCULAR
            Sq = "UPDATE CFA SET ESTCFA = 'P' WHERE DOCCFA = '" & Replace(Dr("DOCCFA").ToString, "'", "''") & "' AND TIPCFA = '" & Replace(Dr("TIPCFA").ToString, "'", "''") & "' AND NUMCFA = " & Dr("NUMCFA")
            Datos.Sql(Sq, "", False, True)

            ' Both calls run while the invoice is at 'P'.
            Df1_Df2_Carga_Escandallo(Dr("DOCCFA"), Dr("TIPCFA"), Dr("NUMCFA"), Dr("ORICFA"), Dr("CLICFA"), "", 0)
            Actualiza_Cfa(Dr("DOCCFA"), Dr("TIPCFA"), Dr("NUMCFA"), 0)

            ' Restores the status captured in Dr, not the one now stored.
            Sq = "UPDATE CFA SET ESTCFA = '" & Replace(Dr("ESTCFA").ToString, "'", "''") & "' WHERE DOCCFA = '" & Replace(Dr("DOCCFA").ToString, "'", "''") & "' AND TIPCFA = '" & Replace(Dr("TIPCFA").ToString, "'", "''") & "' AND NUMCFA = " & Dr("NUMCFA")
            Datos.Sql(Sq, "", False, True)
        Next


    End Sub


    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '''''''''''' ESTRUCTURAS PARA LOS -REDONDEOS DE FACTURAS
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Structure CuentaImporte
        Dim Cuenta As String
        Dim Importe As Double
    End Structure

    Public Structure Rdl_Str

        'Datos del report
        Public FilePath As String     'Ruta del fichero *.rdl
        Public Copias As String       'Nº copias a imprimir
        'Variables de bases de datos
        Public ComandTextRdl() As String
        Public TablasRdl() As String    'Matriz con las tablas que se usan en el report
        Public JoinsRdl() As String 'Uniones que se producen en el report
        Public CamposRdl() As String 'Campos a usar de las tablas del report
        Public SelectRdl() As String   'Sentencia a usar en el report
        Public WhereRdl() As String    'Sentencia where para el report
        Public Group_Order() As String
        Public Hay_WHERE() As Boolean

        'Datos de tiqueras
        Public PageHeight As String    'Medidas de papel longitudinais
        Public OriginalPageHeight As String    'Medidas original
        Public PageWidth As String    'Medidas de papel laterales
        Public LeftMargin As String    'Medidas margen izdo.
        Public RightMargin As String   'Medidas margen drcho.
        Public TopMargin As String     'Medidas margen superior
        Public BottomMargin As String  'Medidas margen inferior

        Public XmlRdl As XmlDocument

    End Structure
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '''''''''''' ESTRUCTURA DE PANTALLAS A USAR EN el proceso
    '''''''''''' windows
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Structure Spanta
        Dim Nombre As String
        Dim Estado As String
        Dim Panta As FR_MANT
    End Structure

End Module
