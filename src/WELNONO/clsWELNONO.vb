Namespace Global.WELNONO.DAL_WELNONO
    ''' <summary>The same settings as CBS_Config, under the name the in-principle screens use.</summary>
    Public Class clsWELNONO
        Inherits WELNONOFRW.FRW.CBS_Config.CBS_Config
    End Class
End Namespace

Namespace Global.WELNONO.WELNONOGEN
    Public Class clsWELNONOGEN
        ''' <summary>One entity value that FuncGetXMLString put into Coln(0), by its name.</summary>
        Public Function FnRtnEntColValue(ByVal Coln() As Collection, ByVal strName As String) As String
            Try
                Return Coln(0).Item(strName)(1)
            Catch ex As Exception
                Throw
            End Try
        End Function
    End Class
End Namespace
