Imports System.Web

Namespace Passwordstate

    Public Class Common

        ''' <summary>
        ''' Returns the style block that gives the page's BaseColor elements the branded colour that
        ''' SystemSetting.QueryBrandedColors read for this request.
        ''' </summary>
        Public Shared Function ReturnCSSStyling() As String
            Return "<style type=""text/css"">.BaseColor { background-color: " & HttpContext.Current.Items("BaseColor") & "; }</style>"
        End Function

        ''' <summary>
        ''' Returns the client's address. A proxy or load balancer puts it first in
        ''' X-Forwarded-For; without that header it is the request's own address.
        ''' </summary>
        Public Shared Function GetIPAddress() As String
            Dim strForwardedFor As String = HttpContext.Current.Request.ServerVariables("HTTP_X_FORWARDED_FOR")
            If strForwardedFor <> "" Then
                Return strForwardedFor.Split(","c)(0).Trim()
            End If
            Return HttpContext.Current.Request.UserHostAddress
        End Function

        Public Shared Function GetCurrentDateTime() As DateTime
            Return DateTime.Now
        End Function

    End Class

End Namespace
