Partial Class Frm_JalmeRa21
End Class
