Partial Class Diseny
    Inherits System.Windows.Forms.Form

    Friend WithEvents LblTab As TextBox
    Friend WithEvents TxtTab As TextBox
    Friend WithEvents Label35 As Label
    Friend WithEvents Label34 As Label
    Friend WithEvents Label33 As Label
    Friend WithEvents LblAviso As TextBox
    Friend WithEvents TxtAviso As TextBox
    Friend WithEvents CopiarPosXTax As Button
    Friend WithEvents PegarPosXTamX As Button
    Friend WithEvents CalcLblThor As Button
    Friend WithEvents Amedida As GroupBox
    Friend WithEvents AmedidaN As RadioButton
    Friend WithEvents AmedidaS As RadioButton
    Friend WithEvents BotAviso As TextBox
End Class
