' Stand-in for the framework's CBS_Config (the maker's framework can't be had): the one
' connection setting, read from the WELNONO_DB environment variable, default on 127.0.0.1.
Namespace THEMEPROCBSFRW.FRW.CBS_Config
    Public Class CBS_Config
        Public Const ConnectionVariable As String = "WELNONO_DB"
        Public Const DefaultConnection As String = "Host=127.0.0.1;Port=5432;Database=welnono;Username=welnono;Password=welnono"

        Public Shared ReadOnly Property ConnectionString() As String
            Get
                Dim strConn As String = Environment.GetEnvironmentVariable(ConnectionVariable)
                Return If(String.IsNullOrEmpty(strConn), DefaultConnection, strConn)
            End Get
        End Property
    End Class
End Namespace
