' Answers the current domain's assembly-resolve requests by loading three libraries from embedded
' resource bytes.
Option Strict On
Option Explicit On


Namespace My

    Partial Friend Class MyApplication

        ''' <summary>
        ''' WithEvents lets the Handles clause below subscribe to this domain's events.
        ''' </summary>
        Private WithEvents Domain As AppDomain = AppDomain.CurrentDomain

        Private Function DomainCheck(sender As Object, e As ResolveEventArgs) As System.Reflection.Assembly Handles Domain.AssemblyResolve
            ' Substring match on the full requested name, so any version qualifies.
            If e.Name.Contains("Npgsql") Then
                Return System.Reflection.Assembly.Load(My.Resources.Npgsql)
            ElseIf e.Name.Contains("Mono.Security") Then
                Return System.Reflection.Assembly.Load(My.Resources.Mono_Security)
            ElseIf e.Name.Contains("QuaroZo.Commons") Then
                Return System.Reflection.Assembly.Load(My.Resources.QuaroZo_Commons)
            Else
                ' Nothing lets the load fail as usual.
                Return Nothing
            End If
        End Function
    End Class
End Namespace
