Namespace Global.WakoTextBox7
    ''' <summary>
    ''' TextBox whose background is OnBackColor while it has the focus and OutBackColor otherwise.
    ''' </summary>
    Public Class WakoTextBox7
        Inherits System.Windows.Forms.TextBox

        Public Property OnBackColor As System.Drawing.Color = System.Drawing.Color.LemonChiffon
        Public Property OutBackColor As System.Drawing.Color = System.Drawing.Color.White

        Protected Overrides Sub OnEnter(e As System.EventArgs)
            Me.BackColor = OnBackColor
            MyBase.OnEnter(e)
        End Sub

        Protected Overrides Sub OnLeave(e As System.EventArgs)
            Me.BackColor = OutBackColor
            MyBase.OnLeave(e)
        End Sub
    End Class
End Namespace
