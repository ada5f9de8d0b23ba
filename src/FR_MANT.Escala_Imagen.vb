' Returns a new bitmap that is the source image redrawn at a given percentage of its size.
Imports System.Data.OleDb
Imports System.Security.Cryptography
Imports System.Data.SqlClient
Imports MailKit.Security
Imports MailKit
Imports MimeKit
Imports System.Drawing.Drawing2D
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Drawing.Printing
Imports Microsoft.VisualBasic.FileIO
Imports System.Drawing.Imaging

Partial Public Class FR_MANT
    Inherits System.Windows.Forms.Form

    Private Function Escala_Imagen(bm_source As Bitmap, resolucion As Integer) As Bitmap
        ' resolucion is a percentage: 50 gives K1 = 0.5, so a 640x480 source yields a 320x240
        ' bitmap.
        Dim K1 As Single = resolucion / 100
        Dim bm_dest = New Bitmap(CInt(bm_source.Width * K1), CInt(bm_source.Height * K1))
        Dim gr_dest = Graphics.FromImage(bm_dest)
        ' The source is stretched one pixel wider and taller than the destination; the excess is
        ' clipped.
        gr_dest.DrawImage(bm_source, 0, 0, bm_dest.Width + 1, bm_dest.Height + 1)
        gr_dest.Dispose()
        Return bm_dest
    End Function
End Class
