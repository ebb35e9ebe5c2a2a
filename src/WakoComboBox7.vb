Namespace Global.WakoComboBox7
    ''' <summary>
    ''' ComboBox that basNetKyoutu7 fills with font and printer names.
    ''' </summary>
    Public Class WakoComboBox7
        Inherits System.Windows.Forms.ComboBox
    End Class
End Namespace
