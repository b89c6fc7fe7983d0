Namespace SAM.DAL
    ''' <summary>Business-operation master screen; its checks go through ClsCommon.</summary>
    Public Class clsDAL_BusOprMaster
    End Class
End Namespace
