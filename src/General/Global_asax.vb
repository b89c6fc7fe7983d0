''' <summary>
''' Application-wide settings. strserver is the LDAP path of the directory searched for Windows
''' users, read from the WELNONO_LDAP environment variable.
''' </summary>
Public Class Global_asax
    Public Const LdapVariable As String = "WELNONO_LDAP"
    Public Const DefaultLdapPath As String = "LDAP://127.0.0.1:3890/dc=welnono,dc=test"
    Public Shared strserver As String = If(Environment.GetEnvironmentVariable(LdapVariable), DefaultLdapPath)
End Class
