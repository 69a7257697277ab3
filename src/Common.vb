Namespace Passwordstate

    Public Module Common

        ''' <summary>
        ''' Fills a session that does not hold PageTitle or CustomLogoFileName yet (its first
        ''' request, or one after it expired) from the appSettings of the same names. A setting
        ''' that is left out gives an empty string, which selects the default logo.
        ''' </summary>
        Public Sub QuerySessionStatus(ByVal path As String)
            Dim session As SessionState.HttpSessionState = HttpContext.Current.Session
            For Each key As String In {"PageTitle", "CustomLogoFileName"}
                If session(key) Is Nothing Then
                    session(key) = If(ConfigurationManager.AppSettings(key), "")
                End If
            Next
        End Sub

    End Module

End Namespace
