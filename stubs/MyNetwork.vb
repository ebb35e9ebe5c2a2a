' Stand-in for one member of Mono's VB runtime: My.Computer.Network.DownloadFile with showUI True
' throws NullReferenceException here (its progress dialog). My.Computer's Network answers with this
' class, whose DownloadFile of that signature hands on to the runtime's own download without the
' progress window. Compiled into the program by the vbproj.
Namespace My
    Partial Friend Class MyComputer
        Public Shadows ReadOnly Property Network As New MyNetwork
    End Class

    Friend Class MyNetwork
        Inherits Microsoft.VisualBasic.Devices.Network

        Public Shadows Sub DownloadFile(address As String, destinationFileName As String, userName As String, password As String,
                                        showUI As Boolean, connectionTimeout As Integer, overwrite As Boolean,
                                        onUserCancel As Microsoft.VisualBasic.FileIO.UICancelOption)
            MyBase.DownloadFile(address, destinationFileName, userName, password, False, connectionTimeout, overwrite, onUserCancel)
        End Sub
    End Class
End Namespace
