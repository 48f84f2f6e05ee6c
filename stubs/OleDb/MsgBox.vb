' Stand-in for Microsoft.VisualBasic's MsgBox, which needs Windows Forms and throws
' PlatformNotSupportedException on Linux. It sits in the uploads' own namespace, so their
' unchanged MsgBox calls reach it, and writes the message to standard error.
Namespace Global.WELNONO.DAL_LOANS
    Public Module MsgBoxStandIn
        Public Sub MsgBox(ByVal Prompt As Object)
            Console.Error.WriteLine(Prompt)
        End Sub
    End Module
End Namespace
