' The shared helpers of basNetKyoutu7 that the forms and modules lean on.
Public Class KyoutuTests

    <Test>
    Public Sub WarekiTextThatCannotBeReadIsNoDate()
        ' The same text passes with 1 and fails with 0, so the second argument decides here; empty
        ' text fails.
        Assert.IsTrue(basNetKyoutu7.Is_Date_Wareki("令和02年05/01", 1))
        Assert.IsFalse(basNetKyoutu7.Is_Date_Wareki("", 1))
        Assert.IsFalse(basNetKyoutu7.Is_Date_Wareki("令和02年05/01", 0))
    End Sub

    <Test>
    Public Sub DeletingAFileSaysWhetherOneWasThere()
        ' GetTempFileName creates an empty file, so the first delete finds one.
        Dim strFile As String = Path.GetTempFileName()

        Assert.IsTrue(basNetKyoutu7.File_Found_Delete(strFile))
        Assert.IsFalse(File.Exists(strFile))
        Assert.IsFalse(basNetKyoutu7.File_Found_Delete(strFile))
    End Sub
End Class
