' Grants the portatil database account rights on a fixed set of tables and one function, but only
' when a parameter and the company checks agree. A private routine separately fills country data
' by calling Paises when the PAI table holds no rows.
Partial Module Version8

    Public Sub Permisos_Usuarios()

        ' Runs only when parameter PORTA is "N", at least one of CELDA, PROFESA or CCH0 is set,
        ' and neither CRESPOH nor CREYSI is; VB's And does not short-circuit, so every Empresa
        ' call is evaluated regardless.
        If Par("PORTA") = "N" And (Empresa("CELDA") Or Empresa("PROFESA") Or Empresa("CCH0")) _
           And Not Empresa("CRESPOH") And Not Empresa("CREYSI") Then

            ' Each grant is its own Sql call with the same trailing arguments, so adding a right
            ' means adding one more line of the same shape.
            Sql("GRANT EXECUTE ON FN_VIMPCOB TO portatil", "", False, True)
            Sql("GRANT SELECT ON FAM TO portatil", "", False, True)
            Sql("GRANT SELECT ON ART TO portatil", "", False, True)
            Sql("GRANT SELECT ON FPA TO portatil", "", False, True)
            Sql("GRANT SELECT ON CLI TO portatil", "", False, True)
            Sql("GRANT SELECT ON DIE TO portatil", "", False, True)
            Sql("GRANT SELECT ON CLN TO portatil", "", False, True)
            Sql("GRANT SELECT ON ARA TO portatil", "", False, True)
            Sql("GRANT SELECT ON CAR TO portatil", "", False, True)
            Sql("GRANT SELECT ON COB TO portatil", "", False, True)
            Sql("GRANT SELECT ON TC1 TO portatil", "", False, True)
            Sql("GRANT SELECT ON CLA TO portatil", "", False, True)
            Sql("GRANT SELECT ON SUB TO portatil", "", False, True)
            Sql("GRANT SELECT ON ENV TO portatil", "", False, True)
            Sql("GRANT SELECT ON AGV TO portatil", "", False, True)
            Sql("GRANT SELECT ON WEBN TO portatil", "", False, True)
            Sql("GRANT SELECT ON PTOS TO portatil", "", False, True)
            ' Write rights here go only to PTOS, ARA, ART, ACOM, AFC, COB, CPC and DPC; the other
            ' tables receive SELECT alone in this block.
            Sql("GRANT INSERT ON PTOS TO portatil", "", False, True)
            Sql("GRANT UPDATE ON PTOS TO portatil", "", False, True)
            Sql("GRANT SELECT ON MAR TO portatil", "", False, True)
            Sql("GRANT SELECT ON DES TO portatil", "", False, True)
            Sql("GRANT UPDATE ON ARA TO portatil", "", False, True)
            Sql("GRANT UPDATE ON ART TO portatil", "", False, True)
            Sql("GRANT SELECT ON ACOM TO portatil", "", False, True)
            Sql("GRANT UPDATE ON ACOM TO portatil", "", False, True)
            Sql("GRANT SELECT ON PAR TO portatil", "", False, True)
            Sql("GRANT SELECT ON AEA TO portatil", "", False, True)
            Sql("GRANT SELECT ON AFC TO portatil", "", False, True)
            Sql("GRANT INSERT ON AFC TO portatil", "", False, True)
            Sql("GRANT INSERT ON COB TO portatil", "", False, True)
            Sql("GRANT UPDATE ON CPC TO portatil", "", False, True)
            Sql("GRANT INSERT ON CPC TO portatil", "", False, True)
            Sql("GRANT SELECT ON CPC TO portatil", "", False, True)
            Sql("GRANT INSERT ON DPC TO portatil", "", False, True)
            Sql("GRANT SELECT ON DPC TO portatil", "", False, True)

        End If

    End Sub


    Private Sub Errores_y_Fallos()

        ' The count in the first cell of the first row decides: 0 calls Paises, while any positive
        ' count leaves existing rows untouched.
        If Sel("SELECT COUNT(*) FROM PAI", "", "", False, False, "", "", False).Tables(0).Rows(0).Item(0) = 0 Then Call Paises()

    End Sub

End Module
