Namespace THEMEPROCBSGEN
    ''' <summary>
    ''' General helpers shared by the BL classes. The environment variables arrive as one
    ''' Collection each, holding the variable's "Name" and "Value".
    ''' </summary>
    Public Class clsTHEMEPROCBSGEN
        Public Function FnRtnEntColValue(ByVal colnEntVar() As Collection, ByVal strName As String) As String
            If colnEntVar Is Nothing Then Return ""
            For Each colVar As Collection In colnEntVar
                If String.Equals(colVar("Name"), strName, StringComparison.OrdinalIgnoreCase) Then Return colVar("Value")
            Next
            Return ""
        End Function
    End Class
End Namespace

Namespace WELNONOGEN
    Public Class clsWELNONOGEN
        Inherits THEMEPROCBSGEN.clsTHEMEPROCBSGEN
    End Class
End Namespace

Namespace DAL_THEMEPROCBS
    Public Class clsTHEMEPROCBS
    End Class
End Namespace

Namespace DAL_WELNONO
    Public Class clsWELNONO
        Inherits DAL_THEMEPROCBS.clsTHEMEPROCBS
    End Class
End Namespace

Public Class clsBLBusnValidation
End Class

Public Class clsDALBusnValidation
End Class

Public Class ClsSecurity
End Class
