Namespace Web.Dc.API
    ''' <summary>
    ''' The page that the NCT DataCenter login's loopback listener (frmPwd) answers to the browser
    ''' once the sign-in page has redirected there.
    ''' </summary>
    Public NotInheritable Class ReceiverPageHtml
        Public Shared Function GetReceiverHtmlPage() As String
            Return "<!DOCTYPE html><html><head><meta charset=""utf-8""><title>NCT DataCenter</title></head>" &
                   "<body><p>Accesso ricevuto: puoi chiudere questa finestra e tornare al programma.</p></body></html>"
        End Function
    End Class
End Namespace
