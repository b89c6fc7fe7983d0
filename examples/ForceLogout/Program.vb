''' <summary>
''' Does a page's part for the force-logout screen: builds the request for a branch and a user,
''' asks BL_ForceLogout and prints its answer. Usage: ForceLogout.exe BRANCH USER
''' </summary>
Module Program
    Sub Main(ByVal args() As String)
        Dim request As XElement =
            <Request>
                <EnvVar><evUsrBrwLang>en-US</evUsrBrwLang><evMnuId>MNU01</evMnuId></EnvVar>
                <Sam_tBrMst><BrId><%= args(0) %></BrId></Sam_tBrMst>
                <Sam_tUsr_h><UsrId><%= args(1) %></UsrId></Sam_tUsr_h>
            </Request>
        Dim bl As New WELNONO.SAM.BL.BL_ForceLogout With {
            .ScrXmlCaption = "<ScrCaption><Sam_tBrMst><BrId>Branch</BrId></Sam_tBrMst><Sam_tUsr_h><UsrID>User</UsrID></Sam_tUsr_h></ScrCaption>"}
        Dim answer As String() = bl.FnIsValidInput("example", request.ToString())
        Console.WriteLine("status:  " & answer(0))
        Console.WriteLine("request: " & answer(1))
    End Sub
End Module
