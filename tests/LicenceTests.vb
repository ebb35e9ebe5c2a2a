' The licence check of frmKariPass7: wrong numbers are refused and the user stays on trial.
Public Class LicenceTests

    <Test>
    Public Sub WrongNumbersAreRefused()
        For Each strWrong As String In {"", "87B", "86BC", "87BD", "8XBC"}
            basKariPass7.intUserComplet = 0
            Assert.AreEqual(1, basKariPass7.Check_PassWord("12AB", strWrong), strWrong)
            Assert.AreEqual(0, basKariPass7.intUserComplet, strWrong)
        Next
    End Sub
End Class
