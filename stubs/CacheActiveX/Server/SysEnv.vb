' Stand-in server classes of the package SysEnv (system environment), called members only.
Namespace Server.SysEnv

    ''' <summary>The image server, as seen inside the hospital (NatMode 0) or from outside (table ImageServer: NatMode, ServerName, Port).</summary>
    Public Class ImageServer
        Inherits ServerObject

        ''' <summary>The server's name for the NAT mode; "" when none is set.</summary>
        Public Function GetServerNameARP(ByVal natMode As String) As String
            Dim row As String() = Store.Find("ImageServer", Number(natMode))
            Return If(row Is Nothing, "", row(1))
        End Function

        ''' <summary>The server's port for the NAT mode; "" when none is set.</summary>
        Public Function GetServerPortARP(ByVal natMode As String) As String
            Dim row As String() = Store.Find("ImageServer", Number(natMode))
            Return If(row Is Nothing, "", row(2))
        End Function
    End Class
End Namespace
