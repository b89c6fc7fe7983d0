''' <summary>Branch checks of the bank system init screen: those of the branch entry screen.</summary>
Public Class DAL_BanksysInit
    Inherits SAM.DAL.clsDAL_BranchEntity
End Class
