Namespace Passwordstate

    Public Class Common

        ''' <summary>
        ''' The theme colours from web.config's appSettings BaseColor and PageBackground, as one
        ''' style block for the classes the markup gives them to.
        ''' </summary>
        Public Shared Function ReturnCSSStyling() As String

            Return "<style type=""text/css"">" & vbCrLf &
                ".BaseColor { background-color: " & ConfigurationManager.AppSettings("BaseColor") & "; }" & vbCrLf &
                ".PageBackground { background-color: " & ConfigurationManager.AppSettings("PageBackground") & "; }" & vbCrLf &
                "</style>" & vbCrLf

        End Function

    End Class

End Namespace
