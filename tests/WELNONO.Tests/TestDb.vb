<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Sets up the rows a test needs in the database that src/Schema.sql describes.</summary>
Public Module TestDb
    Public Sub Exec(ByVal strSql As String, ByVal ParamArray values() As Object)
        Using con As New Npgsql.NpgsqlConnection(THEMEPROCBSFRW.FRW.CBS_Config.CBS_Config.ConnectionString)
            con.Open()
            Using cmd As New Npgsql.NpgsqlCommand(strSql, con)
                For i As Integer = 0 To values.Length - 1
                    cmd.Parameters.AddWithValue("p" & i, values(i))
                Next
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>A request as a page builds it: the environment variables, then the screen's tables.</summary>
    Public Function Request(ByVal strMode As String, ByVal ParamArray tables() As XElement) As String
        Return <Request>
                   <EnvVar><evUsrBrwLang>en-US</evUsrBrwLang><evMnuId>MNU01</evMnuId><evUsrId>admin</evUsrId><evOprtnTag><%= strMode %></evOprtnTag></EnvVar>
                   <%= tables %>
               </Request>.ToString()
    End Function

    Public Function Codes(ByVal strXml As String) As String()
        Return XElement.Parse("<r>" & strXml & "</r>").Descendants("Message").Select(Function(m) m.@Code).ToArray()
    End Function

    ''' <summary>A reply that failed with exactly these message codes.</summary>
    Public Sub Fails(ByVal ret As String(), ByVal ParamArray strCodes() As String)
        Assert.Equal("0", ret(0))
        Assert.Equal(strCodes, Codes(ret(1)))
    End Sub

    Public Sub Passes(ByVal ret As String())
        Assert.Equal("-1", ret(0))
        Assert.Empty(Codes(ret(1)))
    End Sub
End Module
