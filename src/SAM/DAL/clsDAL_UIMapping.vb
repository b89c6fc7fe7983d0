Namespace SAM.DAL
    ''' <summary>Data access of the UI mapping screen; its checks go through ClsCommon.</summary>
    Public Class clsDAL_UIMapping
        Private objDA As TTDataAccess.FRW.TTDataAccess.DataAccess

        Public Sub FuncInitComp()
            If objDA Is Nothing Then objDA = New TTDataAccess.FRW.TTDataAccess.DataAccess
        End Sub
    End Class
End Namespace
