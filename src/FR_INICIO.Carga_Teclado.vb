' Builds the Teclado table used for key assignments on this start form: one string column per key
' or key combination, then action text written into the Caption of a few of those columns. The
' columns go in a fixed order. First come ESC and ENTER. Next are F1 to F12, plain and with the
' CTR+, ALT+, MAY+ and ALTGR+ prefixes. Then come A to Z with Ñ under CTR+, ALT+ and MAY+, then
' plain A to Z without Ñ, then the digits 0 to 9, for 179 columns. Every Caption starts empty.
' MAY+F4 always receives an action, and further ALT, ALTGR and MAY function-key columns receive
' actions only when Glo_Desarrollo or Glo_DesarrolloBraletro is true. Lookups of these names on
' Teclado only succeed after Carga_Teclado has run, and it can run only once per table because
' each name may appear just once.
Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Fills Teclado with columns only and adds no rows; a column's name identifies the key and its
    ''' Caption holds the action text. DataColumnCollection.Add throws DuplicateNameException when a
    ''' name is already present, so running this a second time on the same Teclado without clearing
    ''' its columns stops at the ESC column. Positions follow the order of the Add calls, so
    ''' anything that reads these columns by index depends on the order kept here.
    ''' </summary>
    Private Sub Carga_Teclado()

        'Carga ESC
        Dim Columna As New DataColumn
        ' Every column is typed String through Type.GetType("System.String"). Caption is set to ""
        ' on purpose: a DataColumn whose Caption is never assigned reports its ColumnName as
        ' Caption, so without this each unbound key would show text such as "ESC" instead of an
        ' empty action.
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "ESC" : Columna.Caption = ""
        ' ESC is the first column, index 0, and ENTER follows at index 1, so the function keys
        ' start at index 2.
        Teclado.Columns.Add(Columna)
        'Carga ENTER
        Columna = New DataColumn
        ' Columna is pointed at a fresh DataColumn before each Add because one DataColumn object
        ' can belong to only one table, and adding the same object again throws an
        ' ArgumentException.
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "ENTER" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga F1
        Columna = New DataColumn
        ' Plain F1 sits at index 2 and plain F12 at index 13; none of the plain function-key
        ' columns receives a caption in this method.
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "F1" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga F2
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "F2" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga F3
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "F3" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga F4
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "F4" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga F5
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "F5" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga F6
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "F6" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga F7
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "F7" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga F8
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "F8" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga F9
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "F9" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga F10
        Columna = New DataColumn
        ' F10 to F12 keep the same pattern; a new key inserted anywhere in this run shifts the
        ' index of every column after it by one.
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "F10" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga F11
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "F11" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga F12
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "F12" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga CTL+F1
        Columna = New DataColumn
        ' Column names use the prefix CTR+ even though the comment above each block says CTL, so
        ' lookups must be written as "CTR+F1" and so on; CTR+F1 is at index 14 and CTR+F12 at
        ' index 25.
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "CTR+F1" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga CTL+F2
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "CTR+F2" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga CTL+F3
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "CTR+F3" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga CTL+F4
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "CTR+F4" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga CTL+F5
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "CTR+F5" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga CTL+F6
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "CTR+F6" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga CTL+F7
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "CTR+F7" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga CTL+F8
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "CTR+F8" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga CTL+F9
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "CTR+F9" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga CTL+F10
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "CTR+F10" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga CTL+F11
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "CTR+F11" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga CTL+F12
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "CTR+F12" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga ALT+F1
        Columna = New DataColumn
        ' ALT+F1 to ALT+F12 occupy indices 26 to 37; of these, F1 to F5, F10 and F12 are given
        ' captions at the end of the method, and only in development mode.
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "ALT+F1" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga ALT+F2
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "ALT+F2" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga ALT+F3
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "ALT+F3" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga ALT+F4
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "ALT+F4" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga ALT+F5
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "ALT+F5" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga ALT+F6
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "ALT+F6" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga ALT+F7
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "ALT+F7" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga ALT+F8
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "ALT+F8" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga ALT+F9
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "ALT+F9" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga ALT+F10
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "ALT+F10" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga ALT+F11
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "ALT+F11" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga ALT+F12
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "ALT+F12" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga MAY+F1
        Columna = New DataColumn
        ' MAY+F1 to MAY+F12 occupy indices 38 to 49; MAY+F4 is the one column in the whole table
        ' whose caption is set in every mode.
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "MAY+F1" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga MAY+F2
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "MAY+F2" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga MAY+F3
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "MAY+F3" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga MAY+F4
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "MAY+F4" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga MAY+F5
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "MAY+F5" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga MAY+F6
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "MAY+F6" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga MAY+F7
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "MAY+F7" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga MAY+F8
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "MAY+F8" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga MAY+F9
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "MAY+F9" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga MAY+F10
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "MAY+F10" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga MAY+F11
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "MAY+F11" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga MAY+F12
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "MAY+F12" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga AltGR+F1
        Columna = New DataColumn
        ' The names are upper-case ALTGR+ while the comments read AltGR; ALTGR+F1 to ALTGR+F12
        ' fill indices 50 to 61, completing the 62 function-key columns (2 plus 5 groups of 12).
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "ALTGR+F1" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga AltGR+F2
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "ALTGR+F2" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga AltGR+F3
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "ALTGR+F3" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga AltGR+F4
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "ALTGR+F4" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga AltGR+F5
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "ALTGR+F5" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga AltGR+F6
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "ALTGR+F6" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga AltGR+F7
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "ALTGR+F7" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga AltGR+F8
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "ALTGR+F8" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga AltGR+F9
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "ALTGR+F9" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga AltGR+F10
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "ALTGR+F10" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga AltGR+F11
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "ALTGR+F11" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga AltGR+F12
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "ALTGR+F12" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)

        'Carga CTL+A
        Columna = New DataColumn
        ' Letter combinations begin here with CTR+A at index 62; each modifier group holds 27
        ' letters because Ñ sits between N and O, so CTR+Z ends at index 88.
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "CTR+A" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga CTL+B
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "CTR+B" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga CTL+C
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "CTR+C" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga CTL+D
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "CTR+D" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga CTL+E
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "CTR+E" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga CTL+F
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "CTR+F" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga CTL+G
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "CTR+G" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga CTL+H
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "CTR+H" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga CTL+I
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "CTR+I" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga CTL+J
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "CTR+J" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga CTL+K
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "CTR+K" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga CTL+L
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "CTR+L" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga CTL+M
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "CTR+M" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga CTL+N
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "CTR+N" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga CTL+Ñ
        Columna = New DataColumn
        ' This name contains a non-ASCII letter, so a lookup must use the same Ñ character and the
        ' source file has to be saved in an encoding that keeps it; otherwise the name would no
        ' longer match.
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "CTR+Ñ" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga CTL+O
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "CTR+O" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga CTL+P
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "CTR+P" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga CTL+Q
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "CTR+Q" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga CTL+R
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "CTR+R" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga CTL+S
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "CTR+S" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga CTL+T
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "CTR+T" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga CTL+U
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "CTR+U" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga CTL+V
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "CTR+V" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga CTL+W
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "CTR+W" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga CTL+X
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "CTR+X" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga CTL+Y
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "CTR+Y" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga CTL+Z
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "CTR+Z" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)

        'Carga ALT+A
        Columna = New DataColumn
        ' ALT+A starts at index 89 and ALT+Z ends at 115, in the same 27-letter order with Ñ after
        ' N.
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "ALT+A" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga ALT+B
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "ALT+B" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga ALT+C
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "ALT+C" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga ALT+D
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "ALT+D" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga ALT+E
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "ALT+E" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga ALT+F
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "ALT+F" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga ALT+G
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "ALT+G" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga ALT+H
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "ALT+H" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga ALT+I
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "ALT+I" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga ALT+J
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "ALT+J" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga ALT+K
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "ALT+K" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga ALT+L
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "ALT+L" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga ALT+M
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "ALT+M" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga ALT+N
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "ALT+N" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga ALT+Ñ
        Columna = New DataColumn
        ' ALT+Ñ follows ALT+N at index 103, matching the position of CTR+Ñ within its own group.
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "ALT+Ñ" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga ALT+O
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "ALT+O" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga ALT+P
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "ALT+P" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga ALT+Q
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "ALT+Q" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga ALT+R
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "ALT+R" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga ALT+S
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "ALT+S" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga ALT+T
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "ALT+T" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga ALT+U
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "ALT+U" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga ALT+V
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "ALT+V" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga ALT+W
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "ALT+W" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga ALT+X
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "ALT+X" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga ALT+Y
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "ALT+Y" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga ALT+Z
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "ALT+Z" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)

        'Carga MAY+A
        Columna = New DataColumn
        ' MAY+A starts at index 116 and MAY+Z ends at 142, after which the table holds 143
        ' columns.
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "MAY+A" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga MAY+B
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "MAY+B" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga MAY+C
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "MAY+C" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga MAY+D
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "MAY+D" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga MAY+E
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "MAY+E" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga MAY+F
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "MAY+F" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga MAY+G
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "MAY+G" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga MAY+H
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "MAY+H" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga MAY+I
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "MAY+I" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga MAY+J
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "MAY+J" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga MAY+K
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "MAY+K" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga MAY+L
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "MAY+L" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga MAY+M
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "MAY+M" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga MAY+N
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "MAY+N" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga MAY+Ñ
        Columna = New DataColumn
        ' MAY+Ñ at index 130 is the last Ñ column; the plain letter range added by the loop below
        ' has none.
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "MAY+Ñ" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga MAY+O
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "MAY+O" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga MAY+P
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "MAY+P" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga MAY+Q
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "MAY+Q" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga MAY+R
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "MAY+R" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga MAY+S
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "MAY+S" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga MAY+T
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "MAY+T" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga MAY+U
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "MAY+U" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga MAY+V
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "MAY+V" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga MAY+W
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "MAY+W" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga MAY+X
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "MAY+X" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga MAY+Y
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "MAY+Y" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        'Carga MAY+Z
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "MAY+Z" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)

        ' Plain letters come from a loop, where Chr turns the codes 65 to 90 into "A" to "Z",
        ' giving 26 columns at indices 143 to 168; Ñ lies outside that code range, so unlike the
        ' modifier groups this group has no Ñ column. An Int16 counter is enough since the top
        ' value is 90.
        For I As Int16 = 65 To 90
            Columna = New DataColumn
            ' For example, I = 65 gives ColumnName "A" and I = 90 gives "Z"; these
            ' single-character names cannot clash with prefixed names such as "MAY+A", so Add does
            ' not throw here.
            Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = Chr(I) : Columna.Caption = ""
            Teclado.Columns.Add(Columna)
        Next

        ' The digit columns "0" to "9" are written out and land at indices 169 to 178, for 179
        ' columns in all. Because their names are digit strings, Teclado.Columns("0") finds the
        ' digit column by name, while Teclado.Columns(0) with an integer argument returns ESC at
        ' index 0.
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "0" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "1" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "2" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "3" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "4" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "5" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "6" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "7" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "8" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)
        Columna = New DataColumn
        Columna.DataType = Type.GetType("System.String") : Columna.ColumnName = "9" : Columna.Caption = ""
        Teclado.Columns.Add(Columna)

        ' Set outside any condition, so this is the only caption present when both development
        ' flags are false. Caption text follows the form (FUN-name=argument). The string passed to
        ' Columns must match a name added above, because the name indexer returns Nothing for an
        ' unknown name and the Caption assignment would then throw NullReferenceException.
        Teclado.Columns("MAY+F4").Caption = "(FUN-BUSCA-TODO=)"

        ' Or on two Booleans is true when either flag is true; when both are false, every caption
        ' except MAY+F4 stays "".
        If (Glo_Desarrollo Or Glo_DesarrolloBraletro) Then
            ' ALT+F1 to ALT+F5 each receive action text. ALT+F2 carries two parenthesised tokens
            ' joined in one string, which shows that a single caption can hold more than one
            ' (FUN-...=) token.
            Teclado.Columns("ALT+F1").Caption = "(FUN-PRUEBAS001=)" '-- Creamos botón de pruebas -- ' 
            Teclado.Columns("ALT+F2").Caption = "(FUN-ENABLETTXT=)(FUN-ENABLETBOT=)"
            Teclado.Columns("ALT+F3").Caption = "(FUN-MUESTRATXT=)"
            Teclado.Columns("ALT+F4").Caption = "(FUN-VOLCADOTXT=)"
            Teclado.Columns("ALT+F5").Caption = "(FUN-DEPURA-FIC=)(FUN-DEPURA-FIC=)"


            ' ALT+F10 and ALTGR+F10 receive identical text, whose argument after the equals sign
            ' ends with a vertical bar inside the parentheses; any copy of this binding must keep
            ' that text character for character.
            Teclado.Columns("ALT+F10").Caption = "(FUN-ABRE-PANTA=U-CFG|)" '-- Llamamos a Pantalla de Usuarios Accesos --'
            Teclado.Columns("ALTGR+F10").Caption = "(FUN-ABRE-PANTA=U-CFG|)" '-- Llamamos a Pantalla de Usuarios Accesos --'
            ' The same (FUN-PANTA-DISE=) text, with an empty argument, goes to three F12
            ' combinations: MAY+F12, ALT+F12 and ALTGR+F12. In development mode this makes MAY+F12
            ' and MAY+F4 the two MAY columns with captions.
            Teclado.Columns("MAY+F12").Caption = "(FUN-PANTA-DISE=)"
            Teclado.Columns("ALT+F12").Caption = "(FUN-PANTA-DISE=)"
            Teclado.Columns("ALTGR+F12").Caption = "(FUN-PANTA-DISE=)"

        End If
        ' These ALTGR+F1 to F5 assignments, like the ALT+F1 to F5 keys in the block above, apply
        ' only in development mode.
        If (Glo_Desarrollo Or Glo_DesarrolloBraletro) Then
            ' This block tests the same condition as the one above. The ALTGR keys set here (F1 to
            ' F5) are different from those set there (F10 and F12), so neither block overwrites
            ' the other and their order has no effect on the result.
            Teclado.Columns("ALTGR+F1").Caption = "(FUN-XXXXXXXXXX=)"
            ' ALTGR+F2 receives only the first of the two tokens given to ALT+F2, so the two keys
            ' are not exact copies of each other.
            Teclado.Columns("ALTGR+F2").Caption = "(FUN-ENABLETTXT=)"
            ' ALTGR+F3 and ALTGR+F4 repeat the captions of ALT+F3 and ALT+F4, so in development
            ' mode either modifier gives the same text for those keys.
            Teclado.Columns("ALTGR+F3").Caption = "(FUN-MUESTRATXT=)"
            Teclado.Columns("ALTGR+F4").Caption = "(FUN-VOLCADOTXT=)"
            Teclado.Columns("ALTGR+F5").Caption = "(FUN-DEPURA-FIC=)(FUN-DEPURA-FIC=)"
        End If

    End Sub

End Class
