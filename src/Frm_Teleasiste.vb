Partial Class Frm_Teleasiste


End Class
