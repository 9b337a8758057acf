Imports System.Net
Imports System.Net.Http

''' <summary>
''' jQuery and jQuery UI (the npm packages that run/build.sh copies into 001's Scripts folder) on
''' the pages that open dialogs: Scripts/ArchiOffice.js, which the pages include, writes their tags.
''' </summary>
Public Class AlertDialogTests

    <Fact>
    Public Sub TheUsersPageLoadsJQueryAndJQueryUIAndTheyAreServed()
        Dim user As New WebUser()
        user.LogIn()
        user.Get("/Preference/Preference.aspx")
        Dim include As New Uri(user.Url, Find(user.Get("/Preference/UsersDetails.aspx"), "<script[^>]*src=""([^""]*ArchiOffice\.js)"""))
        Dim script = user.Client.GetStringAsync(include).Result

        ' each file the include writes, beside the include, and what it holds
        For Each f In {({"jquery.js", "jQuery JavaScript Library"}), ({"jquery-ui.js", "$.widget( ""ui.dialog"""}), ({"jquery-ui.css", ".ui-dialog"})}
            Assert.Contains("dir + '" & f(0), script)
            Using response = user.Client.GetAsync(New Uri(include, f(0))).Result
                Assert.Equal(HttpStatusCode.OK, response.StatusCode)
                Assert.Contains(f(1), response.Content.ReadAsStringAsync().Result)
            End Using
        Next
    End Sub

End Class
