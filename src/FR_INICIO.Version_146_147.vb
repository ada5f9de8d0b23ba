' Moves the database from the version held in MiVersion to the next one by sending a fixed
' sequence of SQL statements through Sql and then recording the new number in VERSION.
' Version_146_147 first stores an 'X'-prefixed version marker and reports progress through Depura
' and the Abriendo label. It then adds two columns to CLI, rebuilds and reseeds the CLR colour
' table, reseeds TAL when the Empresa check returns False, and creates eleven new tables, each
' followed at once by its unique index. MiVersion is shared state: it is read to build the next
' number and overwritten at the end. Glo_Catalogo feeds the messages, and Iniciando7 decides
' whether statement errors are ignored.
Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs the upgrade steps in a fixed order and advances the version at the end. MiVersion must
    ''' have at least five characters, with the running number in characters 3 to 5, because the
    ''' next number is derived from that slice. There is no guard that the database really holds
    ''' MiVersion, so calling this twice would repeat the ALTER, DROP, DELETE and CREATE statements.
    ''' </summary>
    Public Sub Version_146_147()
        ' The next version string, kept local until every statement has been sent, so MiVersion
        ' still holds the old value while the upgrade runs.
        Dim MiNVersion As String
        ' Takes characters 3 to 5 of MiVersion as a number and adds one. For example, "01146"
        ' gives Mid = "146", Val = 146 and Mins = 147. If those characters are not digits, Val
        ' returns 0 and Mins becomes 1.
        Dim Mins As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        ' Keeps the two-character prefix and pads the counter to three digits. "01146" becomes
        ' "01" + "147" = "01147", and a Mins of 1 gives "01001". A counter above 999 formats as
        ' four digits, which makes the string one character longer and moves the slice the next
        ' upgrade reads.
        MiNVersion = Mid(MiVersion, 1, 2) + Format(Mins, "000")
        ' Stores the old version with a leading 'X' before any change is made, so VERSION matches
        ' neither the old nor the new number while the upgrade is in progress. If the method stops
        ' early, the 'X' value stays in the table because the plain new number is written only in
        ' the last steps.
        Sql("UPDATE VERSION SET VER = 'X" + MiVersion + "'", "", False, True)
        ' Logs the step through Depura, naming both the old and new numbers and the Glo_Catalogo
        ' value. That makes it possible to tell in a log which catalogue was being upgraded when
        ' several are processed.
        Depura("Actualizando versión " + MiVersion + " a " + MiNVersion + "(" + Glo_Catalogo + ")", False)
        ' Shows the same old-to-new information on the Abriendo label so the user can see which
        ' catalogue is busy.
        Abriendo.Text = "(" + Glo_Catalogo + ") Actualizando versión " + MiVersion + " a " + MiNVersion + ". Espere..."
        ' Sets the wait cursor and calls DoEvents so the label text and cursor repaint before the
        ' long run of blocking Sql calls starts. Without the DoEvents the new text might not
        ' appear until the method returns.
        Cursor.Current = Cursors.WaitCursor : Application.DoEvents()
        ' Installs Resume Next only when Iniciando7 is True; in that case any runtime error raised
        ' while sending a statement is skipped and execution goes on with the next statement. When
        ' Iniciando7 is False, no handler is installed here, so an error raised in this method
        ' leaves it at that point. VERSION then keeps the 'X' marker and MiVersion keeps the old
        ' number.
        If Iniciando7 = True Then On Error Resume Next
        ' Holds one statement at a time. It is reassigned before every Sql call, so each call sees
        ' only the text built just before it.
        Dim Ordensqls As String
        ' Adds two columns to CLI. The ALTER, DROP and CREATE TABLE statements are passed through
        ' Arregla_Sql before Sql, while the CREATE INDEX, INSERT, UPDATE and DELETE statements are
        ' sent unchanged. A new statement should follow the same pattern as its kind.
        Ordensqls = "ALTER TABLE CLI ADD PRICLI CHAR(1)" : Sql(Arregla_Sql(Ordensqls), "", False, True)
        ' PABBCO is declared DECIMAL with no precision given, like every DECIMAL column in this
        ' method, so its precision and scale are whatever the database applies by default.
        Ordensqls = "ALTER TABLE CLI ADD PABBCO DECIMAL" : Sql(Arregla_Sql(Ordensqls), "", False, True)
        ' Drops CLR so that it is rebuilt from the fixed list below; any colour rows already
        ' stored are discarded. What happens when the table does not exist depends on the database
        ' and on Sql, and with the Resume Next handler the method goes on either way.
        Ordensqls = "DROP TABLE CLR" : Sql(Arregla_Sql(Ordensqls), "", False, True)
        ' CLR holds a code, a name, an abbreviation and a one-character PROCLR flag. CODCLR is
        ' four characters wide, but every seeded code below uses two, so stored codes are padded
        ' according to the database's CHAR rules.
        Ordensqls = "CREATE TABLE CLR ( CODCLR CHAR(4), " &
                                        " NOMCLR CHAR(35), " &
                                        " ABRCLR CHAR(5), " &
                                        " PROCLR CHAR(1)) " : Sql(Arregla_Sql(Ordensqls), "", False, True)
        ' The unique index on CODCLR is created before the inserts, so any later insert that
        ' repeats a code is rejected by the database. ABRCLR has no index, so equal abbreviations
        ' are accepted, as several seeded rows show.
        Ordensqls = "CREATE UNIQUE INDEX [I_CLR] ON [CLR]([CODCLR])" : Sql(Ordensqls, "", False, True)
        ' Codes 01 to 10 are single colours. The inserts leave PROCLR out, so it starts unset and
        ' is filled in one pass after the last insert.
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('01', 'NEGRO', 'N')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('02', 'MARRON', 'MA')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('03', 'BEIGE', 'BE')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('04', 'AZUL', 'A')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('05', 'ROJO', 'R')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('06', 'BLANCO', 'BL')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('07', 'VERDE', 'V')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('08', 'GRIS', 'GR')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('09', 'LILA', 'LI')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('10', 'AMARILLO', 'AM')" : Sql(Ordensqls, "", False, True)
        ' Most codes from 11 to 90, and 99, combine two base colours: the tens digit gives the
        ' first colour's single-digit code and the units digit the second, with units 0 meaning
        ' code 10. For example, 47 is tens 4 (04 AZUL) and units 7 (07 VERDE), giving AZUL VERDE,
        ' and 30 is 03 BEIGE with 10 AMARILLO. A few codes in that range, such as 20 and 44, hold
        ' names of their own.
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('11', 'NEGRO NEGRO', 'NN')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('12', 'NEGRO MARRON', 'NM')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('13', 'NEGRO BEIG', 'NB')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('14', 'NEGRO AZUL', 'NA')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('15', 'NEGRO ROJO', 'NR')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('16', 'NEGRO BLANCO', 'NB')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('17', 'NEGRO VERDE', 'NV')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('18', 'NEGRO GRIS', 'NG')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('19', 'NEGRO LILA', 'NL')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('20', 'MANDARINA', 'MA')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('21', 'MARRON NEGRO', 'MN')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('22', 'MARRON MARRON', 'MM')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('23', 'MARRON BEIG', 'MB')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('24', 'MARRON AZUL', 'MA')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('25', 'MARRON ROJO', 'MR')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('26', 'MARRON BLANCO', 'MB')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('27', 'MARRON VERDE', 'MV')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('28', 'MARRON GRIS', 'MG')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('29', 'MARRON LILA', 'ML')" : Sql(Ordensqls, "", False, True)
        ' The combined names spell the third colour as BEIG, while code 03 itself is stored as
        ' BEIGE. A search on NOMCLR text therefore matches the two forms differently.
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('30', 'BEIG AMARILLO', 'BA')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('31', 'BEIG NEGRO', 'BN')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('32', 'BEIG MARRON', 'BM')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('33', 'BEIG BEIG', 'BB')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('34', 'BEIG AZUL', 'BA')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('35', 'BEIG ROJO', 'BR')" : Sql(Ordensqls, "", False, True)
        ' This abbreviation is three characters long, unlike its neighbours. ABRCLR is CHAR(5), so
        ' it fits.
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('36', 'BEIG BLANCO', 'BBN')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('37', 'BEIG VERDE', 'BV')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('38', 'BEIG GRIS', 'BG')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('39', 'BEIG LILA', 'BL')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('40', 'AZUL AMARILLO', 'AA')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('41', 'AZUL NEGRO', 'AN')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('42', 'AZUL MARRON', 'AM')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('43', 'AZUL BEIG', 'AB')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('44', 'AZULON', 'AZ')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('45', 'AZUL ROJO', 'AR')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('46', 'AZUL BLANCO', 'AB')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('47', 'AZUL VERDE', 'AV')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('48', 'AZUL GRIS', 'AG')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('49', 'AZUL LILA', 'AL')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('50', 'ROJO AMARILLO', 'RA')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('51', 'ROJO NEGRO', 'RN')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('52', 'ROJO MARRON', 'RM')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('53', 'ROJO BEIG', 'RB')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('54', 'ROJO AZUL', 'RA')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('55', 'ROJO ROJO', 'RR')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('56', 'ROJO BLANCO', 'RB')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('57', 'ROJO VERDE', 'RV')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('58', 'ROJO GRIS', 'RG')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('59', 'ROJO LILA', 'RL')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('60', 'BLANCO AMARILLO', 'BA')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('61', 'BLANCO NEGRO', 'BN')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('62', 'BLANCO MARRON', 'BM')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('63', 'BLANCO BEIG', 'BB')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('64', 'BLANCO AZUL', 'BA')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('65', 'BLANCO ROJO', 'BR')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('67', 'BLANCO VERDE', 'BV')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('68', 'BLANCO GRIS', 'BG')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('69', 'BLANCO LILA', 'BL')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('70', 'VERDE AMARILLO', 'VA')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('71', 'VERDE NEGRO', 'VN')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('72', 'VERDE MARRON', 'VM')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('73', 'VERDE BEIG', 'VB')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('74', 'VERDE AZUL', 'VA')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('75', 'VERDE ROJO', 'VR')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('76', 'VERDE BLANCO', 'VB')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('77', 'VERDE VERDE', 'VV')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('78', 'VERDE GRIS', 'VG')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('79', 'VERDE LILA', 'VL')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('80', 'GRIS AMARILLO', 'GA')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('81', 'GRIS NEGRO', 'GN')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('82', 'GRIS MARRON', 'GM')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('83', 'GRIS BEIG', 'GB')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('84', 'GRIS AZUL', 'GA')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('85', 'GRIS ROJO', 'GR')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('86', 'GRIS BLANCO', 'GB')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('87', 'GRIS VERDE', 'GV')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('88', 'GRIS GRIS', 'GG')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('89', 'GRIS LILA', 'GL')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('90', 'LILA AMARILLO', 'LA')" : Sql(Ordensqls, "", False, True)
        ' Codes 91 to 98 are single named colours that do not follow the tens/units pattern used
        ' above.
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('91', 'ORO', 'OR')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('92', 'COBRE', 'CO')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('93', 'PLATA', 'PL')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('94', 'ESTAÑO', 'ES')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('95', 'ROSA', 'RO')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('96', 'AZUL CELESTE', 'AC')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('97', 'VERDE PASTEL', 'VP')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('98', 'NARANJA', 'NA')" : Sql(Ordensqls, "", False, True)
        Ordensqls = "INSERT INTO CLR (CODCLR, NOMCLR, ABRCLR) VALUES ('99', 'LILA LILA', 'LL')" : Sql(Ordensqls, "", False, True)
        ' Sets PROCLR to 'S' on every row at once, because the inserts left it unset. The table
        ' was just dropped and recreated, so this affects only the rows seeded above.
        Ordensqls = "UPDATE CLR SET PROCLR = 'S'" : Sql(Ordensqls, "", False, True)
        ' The size table TAL is reseeded only when Empresa returns False for its fixed argument;
        ' otherwise TAL keeps its current rows. TAL is not created here, so these statements rely
        ' on it already having the columns they name.
        If Empresa("LANVOZO") = False Then
            ' Clears TAL before reseeding so the fixed codes below are not added alongside rows
            ' already stored.
            Ordensqls = "DELETE FROM TAL" : Sql(Ordensqls, "", False, True)
            ' Each TAL row has a code, a name, an ABRTAL label, slots T00TAL to T29TAL and NUMTAL.
            ' In every seeded row T00TAL is two spaces and the sizes start at T01TAL. Unused slots
            ' are padded with two spaces and NUMTAL is 0. This first row has a blank code and
            ' blank sizes throughout.
            Ordensqls = "INSERT INTO TAL (CODTAL,NOMTAL,ABRTAL,T00TAL,T01TAL,T02TAL,T03TAL,T04TAL,T05TAL,T06TAL,T07TAL,T08TAL,T09TAL,T10TAL,T11TAL,T12TAL,T13TAL,T14TAL,T15TAL,T16TAL,T17TAL,T18TAL,T19TAL,T20TAL,T21TAL,T22TAL,T23TAL,T24TAL,T25TAL,T26TAL,T27TAL,T28TAL,T29TAL,NUMTAL) VALUES ('  ', 'SIN TALLA', '  ','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ',0)" : Sql(Ordensqls, "", False, True)
            ' Has a single size, '0', in T01TAL, with T00TAL left blank as in every other row.
            Ordensqls = "INSERT INTO TAL (CODTAL,NOMTAL,ABRTAL,T00TAL,T01TAL,T02TAL,T03TAL,T04TAL,T05TAL,T06TAL,T07TAL,T08TAL,T09TAL,T10TAL,T11TAL,T12TAL,T13TAL,T14TAL,T15TAL,T16TAL,T17TAL,T18TAL,T19TAL,T20TAL,T21TAL,T22TAL,T23TAL,T24TAL,T25TAL,T26TAL,T27TAL,T28TAL,T29TAL,NUMTAL) VALUES ('00', 'COMPLEMENTOS', '00','  ','0','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ',0)" : Sql(Ordensqls, "", False, True)
            ' ABRTAL gives the first and last size of the row. Here '38-56' covers the ten even
            ' sizes 38, 40 … 56 in T01TAL to T10TAL.
            Ordensqls = "INSERT INTO TAL (CODTAL,NOMTAL,ABRTAL,T00TAL,T01TAL,T02TAL,T03TAL,T04TAL,T05TAL,T06TAL,T07TAL,T08TAL,T09TAL,T10TAL,T11TAL,T12TAL,T13TAL,T14TAL,T15TAL,T16TAL,T17TAL,T18TAL,T19TAL,T20TAL,T21TAL,T22TAL,T23TAL,T24TAL,T25TAL,T26TAL,T27TAL,T28TAL,T29TAL,NUMTAL) VALUES ('01', 'TALLAS PARES', '38-56','  ','38','40','42','44','46','48','50','52','54','56','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ',0)" : Sql(Ordensqls, "", False, True)
            Ordensqls = "INSERT INTO TAL (CODTAL,NOMTAL,ABRTAL,T00TAL,T01TAL,T02TAL,T03TAL,T04TAL,T05TAL,T06TAL,T07TAL,T08TAL,T09TAL,T10TAL,T11TAL,T12TAL,T13TAL,T14TAL,T15TAL,T16TAL,T17TAL,T18TAL,T19TAL,T20TAL,T21TAL,T22TAL,T23TAL,T24TAL,T25TAL,T26TAL,T27TAL,T28TAL,T29TAL,NUMTAL) VALUES ('02', 'CABALLERO T.ESPAÑOLA', '38-47','  ','38','39','40','41','42','43','44','45','46','47','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ',0)" : Sql(Ordensqls, "", False, True)
            ' Half sizes are stored as text with the '½' character. 6 to 12 in half steps gives 13
            ' values, T01TAL to T13TAL, so sorting or comparing these slots as numbers would not
            ' work.
            Ordensqls = "INSERT INTO TAL (CODTAL,NOMTAL,ABRTAL,T00TAL,T01TAL,T02TAL,T03TAL,T04TAL,T05TAL,T06TAL,T07TAL,T08TAL,T09TAL,T10TAL,T11TAL,T12TAL,T13TAL,T14TAL,T15TAL,T16TAL,T17TAL,T18TAL,T19TAL,T20TAL,T21TAL,T22TAL,T23TAL,T24TAL,T25TAL,T26TAL,T27TAL,T28TAL,T29TAL,NUMTAL) VALUES ('03', 'CABALLERO T.INGLESA', '6-12','  ','6','6½','7','7½','8','8½','9','9½','10','10½','11','11½','12','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ',0)" : Sql(Ordensqls, "", False, True)
            Ordensqls = "INSERT INTO TAL (CODTAL,NOMTAL,ABRTAL,T00TAL,T01TAL,T02TAL,T03TAL,T04TAL,T05TAL,T06TAL,T07TAL,T08TAL,T09TAL,T10TAL,T11TAL,T12TAL,T13TAL,T14TAL,T15TAL,T16TAL,T17TAL,T18TAL,T19TAL,T20TAL,T21TAL,T22TAL,T23TAL,T24TAL,T25TAL,T26TAL,T27TAL,T28TAL,T29TAL,NUMTAL) VALUES ('04', 'CABALLERO T.CONTINENTAL', '38C-47C','  ','38C','39C','40C','41C','42C','43C','44C','45C','46C','47C','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ',0)" : Sql(Ordensqls, "", False, True)
            ' 34 to 42 in half steps fills 17 slots, T01TAL to T17TAL.
            Ordensqls = "INSERT INTO TAL (CODTAL,NOMTAL,ABRTAL,T00TAL,T01TAL,T02TAL,T03TAL,T04TAL,T05TAL,T06TAL,T07TAL,T08TAL,T09TAL,T10TAL,T11TAL,T12TAL,T13TAL,T14TAL,T15TAL,T16TAL,T17TAL,T18TAL,T19TAL,T20TAL,T21TAL,T22TAL,T23TAL,T24TAL,T25TAL,T26TAL,T27TAL,T28TAL,T29TAL,NUMTAL) VALUES ('05', 'SEÑORA T.ESPAÑOLA', '34-42','  ','34','34½','35','35½','36','36½','37','37½','38','38½','39','39½','40','40½','41','41½','42','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ',0)" : Sql(Ordensqls, "", False, True)
            Ordensqls = "INSERT INTO TAL (CODTAL,NOMTAL,ABRTAL,T00TAL,T01TAL,T02TAL,T03TAL,T04TAL,T05TAL,T06TAL,T07TAL,T08TAL,T09TAL,T10TAL,T11TAL,T12TAL,T13TAL,T14TAL,T15TAL,T16TAL,T17TAL,T18TAL,T19TAL,T20TAL,T21TAL,T22TAL,T23TAL,T24TAL,T25TAL,T26TAL,T27TAL,T28TAL,T29TAL,NUMTAL) VALUES ('06', 'SEÑORA T.INGLESA', '3-9','  ','3','3½','4','4½','5','5½','6','6½','7','7½','8','8½','9','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ',0)" : Sql(Ordensqls, "", False, True)
            Ordensqls = "INSERT INTO TAL (CODTAL,NOMTAL,ABRTAL,T00TAL,T01TAL,T02TAL,T03TAL,T04TAL,T05TAL,T06TAL,T07TAL,T08TAL,T09TAL,T10TAL,T11TAL,T12TAL,T13TAL,T14TAL,T15TAL,T16TAL,T17TAL,T18TAL,T19TAL,T20TAL,T21TAL,T22TAL,T23TAL,T24TAL,T25TAL,T26TAL,T27TAL,T28TAL,T29TAL,NUMTAL) VALUES ('07', 'SEÑORA T.CONTINENTAL', '34C-42C','  ','34C','35C','36C','37C','38C','39C','40C','41C','42C','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ',0)" : Sql(Ordensqls, "", False, True)
            Ordensqls = "INSERT INTO TAL (CODTAL,NOMTAL,ABRTAL,T00TAL,T01TAL,T02TAL,T03TAL,T04TAL,T05TAL,T06TAL,T07TAL,T08TAL,T09TAL,T10TAL,T11TAL,T12TAL,T13TAL,T14TAL,T15TAL,T16TAL,T17TAL,T18TAL,T19TAL,T20TAL,T21TAL,T22TAL,T23TAL,T24TAL,T25TAL,T26TAL,T27TAL,T28TAL,T29TAL,NUMTAL) VALUES ('08', 'CABALLERO ESPAÑOLA MEDIOS', '38-46','  ','38','38½','39','39½','40','40½','41','41½','42','42½','43','43½','44','44½','45','45½','46','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ','  ',0)" : Sql(Ordensqls, "", False, True)
            ' This row fills T01TAL to T20TAL with '01' to '20'. That is the largest number of
            ' slots any seeded row uses: 20 of the 29 available, the same count as the numbered 01
            ' to 20 column groups in the tables created below.
            Ordensqls = "INSERT INTO TAL (CODTAL,NOMTAL,ABRTAL,T00TAL,T01TAL,T02TAL,T03TAL,T04TAL,T05TAL,T06TAL,T07TAL,T08TAL,T09TAL,T10TAL,T11TAL,T12TAL,T13TAL,T14TAL,T15TAL,T16TAL,T17TAL,T18TAL,T19TAL,T20TAL,T21TAL,T22TAL,T23TAL,T24TAL,T25TAL,T26TAL,T27TAL,T28TAL,T29TAL,NUMTAL) VALUES ('09', 'TALLAS GENERALES', 'GENERAL','  ','01','02','03','04','05','06','07','08','09','10','11','12','13','14','15','16','17','18','19','20','  ','  ','  ','  ','  ','  ','  ','  ','  ',0)" : Sql(Ordensqls, "", False, True)
        End If
        ' Unlike CLR, SER and the tables after it are created with no DROP first, so an existing
        ' table of the same name and its rows are not removed here. Whether a CREATE on an
        ' existing table stops the method depends on Sql and on the Resume Next handler. CODSER is
        ' three characters, the same width as SERMODE, SERCDCTC and SERCORT.
        Ordensqls = "CREATE TABLE SER ( CODSER CHAR(3), " &
                                       " NOMSER CHAR(35))  " : Sql(Arregla_Sql(Ordensqls), "", False, True)
        ' Unique index on CODSER, so each series code can appear in only one row.
        Ordensqls = "CREATE UNIQUE INDEX [I_SER] ON [SER]([CODSER])" : Sql(Ordensqls, "", False, True)
        ' MODE is keyed by a 15-character code. It holds four DECIMAL prices PV1MODE to PV4MODE
        ' and ten colour slots C01MODE to C10MODE, which are CHAR(4) like CODCLR. TALMODE is
        ' CHAR(2) like the TAL codes, T01MODE to T20MODE are one-character columns, and FAMMODE is
        ' an integer.
        Ordensqls = "CREATE TABLE MODE ( CODMODE CHAR(15), " &
                                        " DESMODE CHAR(65), " &
                                        " PREMODE CHAR(20), " &
                                        " EANMODE CHAR(6), " &
                                        " SERMODE CHAR(3), " &
                                        " PV1MODE DECIMAL, " &
                                        " PV2MODE DECIMAL, " &
                                        " PV3MODE DECIMAL, " &
                                        " PV4MODE DECIMAL, " &
                                        " C01MODE CHAR(4), " &
                                        " C02MODE CHAR(4), " &
                                        " C03MODE CHAR(4), " &
                                        " C04MODE CHAR(4), " &
                                        " C05MODE CHAR(4), " &
                                        " C06MODE CHAR(4), " &
                                        " C07MODE CHAR(4), " &
                                        " C08MODE CHAR(4), " &
                                        " C09MODE CHAR(4), " &
                                        " C10MODE CHAR(4), " &
                                        " TALMODE CHAR(2), " &
                                        " T01MODE CHAR(1), " &
                                        " T02MODE CHAR(1), " &
                                        " T03MODE CHAR(1), " &
                                        " T04MODE CHAR(1), " &
                                        " T05MODE CHAR(1), " &
                                        " T06MODE CHAR(1), " &
                                        " T07MODE CHAR(1), " &
                                        " T08MODE CHAR(1), " &
                                        " T09MODE CHAR(1), " &
                                        " T10MODE CHAR(1), " &
                                        " T11MODE CHAR(1), " &
                                        " T12MODE CHAR(1), " &
                                        " T13MODE CHAR(1), " &
                                        " T14MODE CHAR(1), " &
                                        " T15MODE CHAR(1), " &
                                        " T16MODE CHAR(1), " &
                                        " T17MODE CHAR(1), " &
                                        " T18MODE CHAR(1), " &
                                        " T19MODE CHAR(1), " &
                                        " T20MODE CHAR(1), " &
                                        " FAMMODE INT) " : Sql(Arregla_Sql(Ordensqls), "", False, True)
        ' Unique index on CODMODE, so each model code can appear only once.
        Ordensqls = "CREATE UNIQUE INDEX [I_MODE] ON [MODE]([CODMODE])" : Sql(Ordensqls, "", False, True)
        ' ARACO is keyed by a 15-character model, a 4-character colour and the integer ALMARACO.
        ' It has seven groups of 20 integer columns, each numbered 01 to 20 with the prefixes E,
        ' S, F, O, M, PC and PP. That makes 140 numbered columns plus the 3 key columns, 143 in
        ' all, so a change to the slot count means editing every group.
        Ordensqls = "CREATE TABLE ARACO ( MODARACO CHAR(15), " &
                                         " COLARACO CHAR(4), " &
                                         " ALMARACO INT, " &
                                         " E01ARACO INT, " &
                                         " E02ARACO INT, " &
                                         " E03ARACO INT, " &
                                         " E04ARACO INT, " &
                                         " E05ARACO INT, " &
                                         " E06ARACO INT, " &
                                         " E07ARACO INT, " &
                                         " E08ARACO INT, " &
                                         " E09ARACO INT, " &
                                         " E10ARACO INT, " &
                                         " E11ARACO INT, " &
                                         " E12ARACO INT, " &
                                         " E13ARACO INT, " &
                                         " E14ARACO INT, " &
                                         " E15ARACO INT, " &
                                         " E16ARACO INT, " &
                                         " E17ARACO INT, " &
                                         " E18ARACO INT, " &
                                         " E19ARACO INT, " &
                                         " E20ARACO INT, " &
                                         " S01ARACO INT, " &
                                         " S02ARACO INT, " &
                                         " S03ARACO INT, " &
                                         " S04ARACO INT, " &
                                         " S05ARACO INT, " &
                                         " S06ARACO INT, " &
                                         " S07ARACO INT, " &
                                         " S08ARACO INT, " &
                                         " S09ARACO INT, " &
                                         " S10ARACO INT, " &
                                         " S11ARACO INT, " &
                                         " S12ARACO INT, " &
                                         " S13ARACO INT, " &
                                         " S14ARACO INT, " &
                                         " S15ARACO INT, " &
                                         " S16ARACO INT, " &
                                         " S17ARACO INT, " &
                                         " S18ARACO INT, " &
                                         " S19ARACO INT, " &
                                         " S20ARACO INT, " &
                                         " F01ARACO INT, " &
                                         " F02ARACO INT, " &
                                         " F03ARACO INT, " &
                                         " F04ARACO INT, " &
                                         " F05ARACO INT, " &
                                         " F06ARACO INT, " &
                                         " F07ARACO INT, " &
                                         " F08ARACO INT, " &
                                         " F09ARACO INT, " &
                                         " F10ARACO INT, " &
                                         " F11ARACO INT, " &
                                         " F12ARACO INT, " &
                                         " F13ARACO INT, " &
                                         " F14ARACO INT, " &
                                         " F15ARACO INT, " &
                                         " F16ARACO INT, " &
                                         " F17ARACO INT, " &
                                         " F18ARACO INT, " &
                                         " F19ARACO INT, " &
                                         " F20ARACO INT, " &
                                         " O01ARACO INT, " &
                                         " O02ARACO INT, " &
                                         " O03ARACO INT, " &
                                         " O04ARACO INT, " &
                                         " O05ARACO INT, " &
                                         " O06ARACO INT, " &
                                         " O07ARACO INT, " &
                                         " O08ARACO INT, " &
                                         " O09ARACO INT, " &
                                         " O10ARACO INT, " &
                                         " O11ARACO INT, " &
                                         " O12ARACO INT, " &
                                         " O13ARACO INT, " &
                                         " O14ARACO INT, " &
                                         " O15ARACO INT, " &
                                         " O16ARACO INT, " &
                                         " O17ARACO INT, " &
                                         " O18ARACO INT, " &
                                         " O19ARACO INT, " &
                                         " O20ARACO INT, " &
                                         " M01ARACO INT, " &
                                         " M02ARACO INT, " &
                                         " M03ARACO INT, " &
                                         " M04ARACO INT, " &
                                         " M05ARACO INT, " &
                                         " M06ARACO INT, " &
                                         " M07ARACO INT, " &
                                         " M08ARACO INT, " &
                                         " M09ARACO INT, " &
                                         " M10ARACO INT, " &
                                         " M11ARACO INT, " &
                                         " M12ARACO INT, " &
                                         " M13ARACO INT, " &
                                         " M14ARACO INT, " &
                                         " M15ARACO INT, " &
                                         " M16ARACO INT, " &
                                         " M17ARACO INT, " &
                                         " M18ARACO INT, " &
                                         " M19ARACO INT, " &
                                         " M20ARACO INT, " &
                                         " PC01ARACO INT, " &
                                         " PC02ARACO INT, " &
                                         " PC03ARACO INT, " &
                                         " PC04ARACO INT, " &
                                         " PC05ARACO INT, " &
                                         " PC06ARACO INT, " &
                                         " PC07ARACO INT, " &
                                         " PC08ARACO INT, " &
                                         " PC09ARACO INT, " &
                                         " PC10ARACO INT, " &
                                         " PC11ARACO INT, " &
                                         " PC12ARACO INT, " &
                                         " PC13ARACO INT, " &
                                         " PC14ARACO INT, " &
                                         " PC15ARACO INT, " &
                                         " PC16ARACO INT, " &
                                         " PC17ARACO INT, " &
                                         " PC18ARACO INT, " &
                                         " PC19ARACO INT, " &
                                         " PC20ARACO INT, " &
                                         " PP01ARACO INT, " &
                                         " PP02ARACO INT, " &
                                         " PP03ARACO INT, " &
                                         " PP04ARACO INT, " &
                                         " PP05ARACO INT, " &
                                         " PP06ARACO INT, " &
                                         " PP07ARACO INT, " &
                                         " PP08ARACO INT, " &
                                         " PP09ARACO INT, " &
                                         " PP10ARACO INT, " &
                                         " PP11ARACO INT, " &
                                         " PP12ARACO INT, " &
                                         " PP13ARACO INT, " &
                                         " PP14ARACO INT, " &
                                         " PP15ARACO INT, " &
                                         " PP16ARACO INT, " &
                                         " PP17ARACO INT, " &
                                         " PP18ARACO INT, " &
                                         " PP19ARACO INT, " &
                                         " PP20ARACO INT)  " : Sql(Arregla_Sql(Ordensqls), "", False, True)
        ' The unique index on model, colour and ALMARACO allows at most one ARACO row for each
        ' combination of the three.
        Ordensqls = "CREATE UNIQUE INDEX [I_ARACO] ON [ARACO]([MODARACO],[COLARACO],[ALMARACO])" : Sql(Ordensqls, "", False, True)
        ' CDCTC is a header table whose key is document (3 chars), type (1), series (3) and an
        ' integer number. VD0CDCTC to VD3CDCTC and VA0CDCTC to VA3CDCTC repeat that same shape
        ' (CHAR(3), CHAR(1), CHAR(3), INT), so each group can hold the full key of another CDCTC
        ' row. PABCDCTC and PRICDCTC have the same types as the PABBCO and PRICLI columns added to
        ' CLI at the start.
        Ordensqls = "CREATE TABLE CDCTC ( DOCCDCTC CHAR(3), " &
                                         " TIPCDCTC CHAR(1), " &
                                         " SERCDCTC CHAR(3), " &
                                         " NUMCDCTC INT, " &
                                         " ESTCDCTC CHAR(1), " &
                                         " FECCDCTC DATE, " &
                                         " FEECDCTC DATE, " &
                                         " FEVCDCTC DATE, " &
                                         " SRECDCTC CHAR(20), " &
                                         " NRECDCTC CHAR(20), " &
                                         " FPACDCTC INT, " &
                                         " AGECDCTC INT, " &
                                         " COMCDCTC DECIMAL, " &
                                         " DCOCDCTC DECIMAL, " &
                                         " DPPCDCTC DECIMAL, " &
                                         " DESCDCTC DECIMAL, " &
                                         " NBUCDCTC INT, " &
                                         " EMPCDCTC CHAR(3), " &
                                         " ENVCDCTC CHAR(2), " &
                                         " FMECDCTC CHAR(35), " &
                                         " TXTCDCTC CHAR(60), " &
                                         " CLICDCTC INT, " &
                                         " DIECDCTC INT, " &
                                         " BA1CDCTC DECIMAL, " &
                                         " BA2CDCTC DECIMAL, " &
                                         " BA3CDCTC DECIMAL, " &
                                         " BA4CDCTC DECIMAL, " &
                                         " BRUCDCTC DECIMAL, " &
                                         " IDCCDCTC DECIMAL, " &
                                         " IDPCDCTC DECIMAL, " &
                                         " IDECDCTC DECIMAL, " &
                                         " BAICDCTC DECIMAL, " &
                                         " IIVCDCTC DECIMAL, " &
                                         " IRECDCTC DECIMAL, " &
                                         " TOTCDCTC DECIMAL, " &
                                         " VD0CDCTC CHAR(3), " &
                                         " VD1CDCTC CHAR(1), " &
                                         " VD2CDCTC CHAR(3), " &
                                         " VD3CDCTC INT, " &
                                         " VA0CDCTC CHAR(3), " &
                                         " VA1CDCTC CHAR(1), " &
                                         " VA2CDCTC CHAR(3), " &
                                         " VA3CDCTC INT, " &
                                         " IVACDCTC CHAR(1), " &
                                         " REQCDCTC CHAR(1), " &
                                         " IV1CDCTC DECIMAL, " &
                                         " RQ1CDCTC DECIMAL, " &
                                         " IV2CDCTC DECIMAL, " &
                                         " RQ2CDCTC DECIMAL, " &
                                         " IV3CDCTC DECIMAL, " &
                                         " RQ3CDCTC DECIMAL, " &
                                         " PABCDCTC DECIMAL, " &
                                         " PRICDCTC CHAR(1), " &
                                         " AVICDCTC MEMO) " : Sql(Arregla_Sql(Ordensqls), "", False, True)
        ' Unique index over the four key columns: the same document, type, series and number can
        ' appear in only one header row.
        Ordensqls = "CREATE UNIQUE INDEX [I_CDCTC] ON [CDCTC]([DOCCDCTC],[TIPCDCTC],[SERCDCTC],[NUMCDCTC])" : Sql(Ordensqls, "", False, True)
        ' DDCTC lines carry the same four key columns as CDCTC plus the line number LINDDCTC.
        ' MODDDCTC, COLDDCTC and ALMDDCTC have the same types as the ARACO key. There are four
        ' groups of 20 integer columns (C, O, F and S), plus PREDDCTC and DT1DDCTC as DECIMAL.
        Ordensqls = "CREATE TABLE DDCTC ( DOCDDCTC CHAR(3), " &
                                         " TIPDDCTC CHAR(1), " &
                                         " SERDDCTC CHAR(3), " &
                                         " NUMDDCTC INT, " &
                                         " LINDDCTC INT, " &
                                         " MODDDCTC CHAR(15), " &
                                         " COLDDCTC CHAR(4), " &
                                         " ALMDDCTC INT, " &
                                         " C01DDCTC INT, " &
                                         " C02DDCTC INT, " &
                                         " C03DDCTC INT, " &
                                         " C04DDCTC INT, " &
                                         " C05DDCTC INT, " &
                                         " C06DDCTC INT, " &
                                         " C07DDCTC INT, " &
                                         " C08DDCTC INT, " &
                                         " C09DDCTC INT, " &
                                         " C10DDCTC INT, " &
                                         " C11DDCTC INT, " &
                                         " C12DDCTC INT, " &
                                         " C13DDCTC INT, " &
                                         " C14DDCTC INT, " &
                                         " C15DDCTC INT, " &
                                         " C16DDCTC INT, " &
                                         " C17DDCTC INT, " &
                                         " C18DDCTC INT, " &
                                         " C19DDCTC INT, " &
                                         " C20DDCTC INT, " &
                                         " PREDDCTC DECIMAL, " &
                                         " DT1DDCTC DECIMAL, " &
                                         " O01DDCTC INT, " &
                                         " O02DDCTC INT, " &
                                         " O03DDCTC INT, " &
                                         " O04DDCTC INT, " &
                                         " O05DDCTC INT, " &
                                         " O06DDCTC INT, " &
                                         " O07DDCTC INT, " &
                                         " O08DDCTC INT, " &
                                         " O09DDCTC INT, " &
                                         " O10DDCTC INT, " &
                                         " O11DDCTC INT, " &
                                         " O12DDCTC INT, " &
                                         " O13DDCTC INT, " &
                                         " O14DDCTC INT, " &
                                         " O15DDCTC INT, " &
                                         " O16DDCTC INT, " &
                                         " O17DDCTC INT, " &
                                         " O18DDCTC INT, " &
                                         " O19DDCTC INT, " &
                                         " O20DDCTC INT, " &
                                         " F01DDCTC INT, " &
                                         " F02DDCTC INT, " &
                                         " F03DDCTC INT, " &
                                         " F04DDCTC INT, " &
                                         " F05DDCTC INT, " &
                                         " F06DDCTC INT, " &
                                         " F07DDCTC INT, " &
                                         " F08DDCTC INT, " &
                                         " F09DDCTC INT, " &
                                         " F10DDCTC INT, " &
                                         " F11DDCTC INT, " &
                                         " F12DDCTC INT, " &
                                         " F13DDCTC INT, " &
                                         " F14DDCTC INT, " &
                                         " F15DDCTC INT, " &
                                         " F16DDCTC INT, " &
                                         " F17DDCTC INT, " &
                                         " F18DDCTC INT, " &
                                         " F19DDCTC INT, " &
                                         " F20DDCTC INT, " &
                                         " S01DDCTC INT, " &
                                         " S02DDCTC INT, " &
                                         " S03DDCTC INT, " &
                                         " S04DDCTC INT, " &
                                         " S05DDCTC INT, " &
                                         " S06DDCTC INT, " &
                                         " S07DDCTC INT, " &
                                         " S08DDCTC INT, " &
                                         " S09DDCTC INT, " &
                                         " S10DDCTC INT, " &
                                         " S11DDCTC INT, " &
                                         " S12DDCTC INT, " &
                                         " S13DDCTC INT, " &
                                         " S14DDCTC INT, " &
                                         " S15DDCTC INT, " &
                                         " S16DDCTC INT, " &
                                         " S17DDCTC INT, " &
                                         " S18DDCTC INT, " &
                                         " S19DDCTC INT, " &
                                         " S20DDCTC INT )" : Sql(Arregla_Sql(Ordensqls), "", False, True)
        ' Unique index over the header key plus LINDDCTC, so line numbers must be distinct within
        ' one document but may repeat across documents.
        Ordensqls = "CREATE UNIQUE INDEX [I_DDCTC] ON [DDCTC]([DOCDDCTC],[TIPDDCTC],[SERDDCTC],[NUMDDCTC],[LINDDCTC])" : Sql(Ordensqls, "", False, True)
        ' CESCO holds one MEMO text per model and colour. Its key columns have the same widths as
        ' the MODE code and the CLR code.
        Ordensqls = "CREATE TABLE CESCO ( MODCESCO CHAR(15), " &
                                         " COLCESCO CHAR(4), " &
                                         " OBSCESCO MEMO ) " : Sql(Arregla_Sql(Ordensqls), "", False, True)
        ' Unique index on model and colour, so each pair has at most one CESCO row.
        Ordensqls = "CREATE UNIQUE INDEX [I_CESCO] ON [CESCO]([MODCESCO],[COLCESCO])" : Sql(Ordensqls, "", False, True)
        ' DESCO holds numbered lines for each model and colour. Each line names an ARTDESCO code
        ' (15 chars), a CLRDESCO colour (4 chars) and a DECIMAL quantity CANDESCO.
        Ordensqls = "CREATE TABLE DESCO ( MODDESCO CHAR(15), " &
                                         " COLDESCO CHAR(4), " &
                                         " LINDESCO INT, " &
                                         " ARTDESCO CHAR(15), " &
                                         " CLRDESCO CHAR(4), " &
                                         " CANDESCO DECIMAL )  " : Sql(Arregla_Sql(Ordensqls), "", False, True)
        ' Unique index on model, colour and LINDESCO, so line numbers must be distinct within one
        ' model and colour.
        Ordensqls = "CREATE UNIQUE INDEX [I_DESCO] ON [DESCO]([MODDESCO],[COLDESCO],[LINDESCO])" : Sql(Ordensqls, "", False, True)
        ' CEN is a header keyed only by the integer NUMCEN, with an integer CLICEN, a date, a
        ' three-character EMPCEN and a MEMO.
        Ordensqls = "CREATE TABLE CEN ( NUMCEN INT, " &
                                       " CLICEN INT, " &
                                       " FECCEN DATE, " &
                                       " EMPCEN CHAR(3), " &
                                       " OBSCEN MEMO ) " : Sql(Arregla_Sql(Ordensqls), "", False, True)
        ' Unique index on NUMCEN, so each number can belong to only one CEN row.
        Ordensqls = "CREATE UNIQUE INDEX [I_CEN] ON [CEN]([NUMCEN])" : Sql(Ordensqls, "", False, True)
        ' DEN holds the lines for a CEN number: a line number, a 15-character article code and a
        ' DECIMAL quantity.
        Ordensqls = "CREATE TABLE DEN ( NUMDEN INT, " &
                                       " LINDEN INT, " &
                                       " ARTDEN CHAR(15), " &
                                       " CANDEN DECIMAL )  " : Sql(Arregla_Sql(Ordensqls), "", False, True)
        ' Unique index on NUMDEN and LINDEN, so each line number can appear once per number.
        Ordensqls = "CREATE UNIQUE INDEX [I_DEN] ON [DEN]([NUMDEN],[LINDEN])" : Sql(Ordensqls, "", False, True)
        ' CORT is a header keyed by a three-character series and an integer number, with two dates
        ' and a MEMO.
        Ordensqls = "CREATE TABLE CORT ( SERCORT CHAR(3), " &
                                        " NUMCORT INT, " &
                                        " FEICORT DATE, " &
                                        " FEFCORT DATE, " &
                                        " OBSCORT MEMO ) " : Sql(Arregla_Sql(Ordensqls), "", False, True)
        ' Unique index on series and number, so each CORT header can exist only once.
        Ordensqls = "CREATE UNIQUE INDEX [I_CORT] ON [CORT]([SERCORT],[NUMCORT])" : Sql(Ordensqls, "", False, True)
        ' DORTC lines are keyed by series, number and line, like CORT plus a line. DOCPDORTC,
        ' TIPPDORTC, NUMPDORTC and LINPDORTC have the same types as the DDCTC document, type,
        ' number and line columns. The 40 numbered columns here are named O01DDCTC to F20DDCTC,
        ' the same names as in DDCTC, so any query against DORTC must use these names.
        Ordensqls = "CREATE TABLE DORTC ( SERDORTC CHAR(3), " &
                                         " NUMDORTC INT, " &
                                         " LINDORTC INT, " &
                                         " DOCPDORTC CHAR(3), " &
                                         " TIPPDORTC CHAR(1), " &
                                         " NUMPDORTC INT, " &
                                         " LINPDORTC INT, " &
                                         " O01DDCTC INT, " &
                                         " O02DDCTC INT, " &
                                         " O03DDCTC INT, " &
                                         " O04DDCTC INT, " &
                                         " O05DDCTC INT, " &
                                         " O06DDCTC INT, " &
                                         " O07DDCTC INT, " &
                                         " O08DDCTC INT, " &
                                         " O09DDCTC INT, " &
                                         " O10DDCTC INT, " &
                                         " O11DDCTC INT, " &
                                         " O12DDCTC INT, " &
                                         " O13DDCTC INT, " &
                                         " O14DDCTC INT, " &
                                         " O15DDCTC INT, " &
                                         " O16DDCTC INT, " &
                                         " O17DDCTC INT, " &
                                         " O18DDCTC INT, " &
                                         " O19DDCTC INT, " &
                                         " O20DDCTC INT, " &
                                         " F01DDCTC INT, " &
                                         " F02DDCTC INT, " &
                                         " F03DDCTC INT, " &
                                         " F04DDCTC INT, " &
                                         " F05DDCTC INT, " &
                                         " F06DDCTC INT, " &
                                         " F07DDCTC INT, " &
                                         " F08DDCTC INT, " &
                                         " F09DDCTC INT, " &
                                         " F10DDCTC INT, " &
                                         " F11DDCTC INT, " &
                                         " F12DDCTC INT, " &
                                         " F13DDCTC INT, " &
                                         " F14DDCTC INT, " &
                                         " F15DDCTC INT, " &
                                         " F16DDCTC INT, " &
                                         " F17DDCTC INT, " &
                                         " F18DDCTC INT, " &
                                         " F19DDCTC INT, " &
                                         " F20DDCTC INT) " : Sql(Arregla_Sql(Ordensqls), "", False, True)
        ' Unique index on series, number and line, so each line number can appear once per CORT
        ' header.
        Ordensqls = "CREATE UNIQUE INDEX [I_DORTC] ON [DORTC]([SERDORTC],[NUMDORTC],[LINDORTC])" : Sql(Ordensqls, "", False, True)
        ' Advances the in-memory version only at this point, after every statement above has been
        ' sent. That way the messages and the slice used to derive the next number always refer to
        ' the old value while the upgrade runs.
        MiVersion = MiNVersion
        ' Replaces the 'X'-prefixed marker with the plain new number. Seeing this value in VERSION
        ' means the method reached its end; the Resume Next handler, when installed, may have
        ' skipped statements that failed along the way.
        Sql("UPDATE VERSION SET VER = '" + MiNVersion + "'", "", False, True)
        ' Reports the new version on the Abriendo label and calls DoEvents so the text repaints at
        ' once, since nothing here resets the wait cursor.
        Abriendo.Text = "Nueva versión " + MiNVersion + " actualizada" : Application.DoEvents()
    End Sub

End Class
