''' <summary>
''' Hidden form that Form1 opens on the NIS login page. The first page loaded gets the stored
''' credentials; the page after the login opens the new-notification page in Form3.
''' </summary>
Public Class Form2

    Private Sub WebBrowser1_DocumentCompleted(ByVal sender As System.Object, ByVal e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs) Handles WebBrowser1.DocumentCompleted
        If Form1.Browser2IsLogin Then
            Form1.LoginToNIS()
        Else
            Form1.BrowseNotification()
        End If
    End Sub

End Class
