Namespace SAM.DAL
    ''' <summary>Data access of the audit view screen; its check reads the request only.</summary>
    Public Class clsDAL_SAMAuditView
        Private objDA As TTDataAccess.FRW.TTDataAccess.DataAccess

        Public Sub FuncInitComp()
            If objDA Is Nothing Then objDA = New TTDataAccess.FRW.TTDataAccess.DataAccess
        End Sub
    End Class
End Namespace
