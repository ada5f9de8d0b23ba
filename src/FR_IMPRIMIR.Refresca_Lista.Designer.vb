Partial Class FR_IMPRIMIR
    Inherits System.Windows.Forms.Form

End Class
