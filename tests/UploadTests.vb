Imports System.Configuration
Imports System.IO
Imports System.Net.Http
Imports System.Text.RegularExpressions

''' <summary>
''' Posts a dealer id and a file to the example page, as a browser does, and presses one of its buttons.
''' </summary>
Public Class UploadTests

    ''' <summary>
    ''' One client shared by all tests; each request is waited on synchronously through .Result.
    ''' </summary>
    Private Shared ReadOnly objClient As New HttpClient
    ''' <summary>
    ''' The example site's logo folder, four levels up from the test output folder.
    ''' </summary>
    Private ReadOnly sLogoFolder As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../example/Images/logo/"))

    Public Sub New()
        ' xUnit builds a new instance for each test, so DEALER_LOGO and the folder are reset
        ' before every test.
        Seed("DEALER_LOGO")
        For Each sFile As String In Directory.GetFiles(sLogoFolder)
            File.Delete(sFile)
        Next
    End Sub

    ' the page's result label
    Private Function Post(ByVal sButton As String, ByVal sDealerId As String, ByVal sFileName As String) As String
        Dim sUrl As String = ConfigurationManager.AppSettings("SITE_URL")
        ' The page is fetched first so that the post carries the same hidden fields a browser
        ' would send back.
        Dim sPage As String = objClient.GetStringAsync(sUrl).Result
        Dim objForm As New MultipartFormDataContent
        ' Only hidden inputs whose attributes appear in exactly the order name, id, value are
        ' matched; an input written otherwise is not sent.
        For Each objHidden As Match In Regex.Matches(sPage, "<input type=""hidden"" name=""(\w+)"" id=""\w+"" value=""([^""]*)""")
            objForm.Add(New StringContent(objHidden.Groups(2).Value), objHidden.Groups(1).Value)
        Next
        objForm.Add(New StringContent(sDealerId), "DealerId")
        ' The body is GIF89a plus the file name, so a saved file's content shows which upload
        ' wrote it.
        objForm.Add(New ByteArrayContent(Text.Encoding.ASCII.GetBytes("GIF89a " & sFileName)), "Logo", sFileName)
        ' A field named after the button, with any value, marks the button as pressed.
        objForm.Add(New StringContent("pressed"), sButton)
        Dim sAnswer As String = objClient.PostAsync(sUrl, objForm).Result.Content.ReadAsStringAsync().Result
        ' Returns the text of the Result span, or an empty string if the page has none.
        Return Regex.Match(sAnswer, "<span id=""Result"">([^<]*)</span>").Groups(1).Value
    End Function

    Private Function LogoRow(ByVal sDealerId As String) As String
        ' All IMAGE values for the dealer are joined by commas, so a duplicate row would show as
        ' two names.
        Return String.Join(",", Rows("SELECT IMAGE FROM DEALER_LOGO WHERE DEALER_ID_FK = " & sDealerId).Cast(Of DataRow)().Select(Function(objRow) objRow(0).ToString()))
    End Function

    <Theory>
    <InlineData("SaveUploadFile")>
    <InlineData("SaveUpload")>
    Public Sub DealerLogo_SavedRecordedAndReplaced(ByVal sButton As String)
        ' The saved name is the dealer id, an underscore and the uploaded name.
        Assert.Equal("42_logo.gif", Post(sButton, "42", "logo.gif"))
        Assert.True(File.Exists(sLogoFolder & "42_logo.gif"))
        Assert.Equal("42_logo.gif", LogoRow("42"))

        Assert.Equal("42_new.jpg", Post(sButton, "42", "new.jpg"))
        Assert.Equal("42_new.jpg", LogoRow("42"))
        ' A new logo removes the old file as well as replacing the row.
        Assert.False(File.Exists(sLogoFolder & "42_logo.gif"))

        ' the same name again keeps the file that the row names
        Assert.Equal("42_new.jpg", Post(sButton, "42", "new.jpg"))
        Assert.Equal("42_new.jpg", LogoRow("42"))
        ' The content is the third upload's, so the file was written again rather than dropped.
        Assert.Equal("GIF89a new.jpg", File.ReadAllText(sLogoFolder & "42_new.jpg"))

        ' a name of more than one dot
        Assert.Equal("42_my.logo.gif", Post(sButton, "42", "my.logo.gif"))
        Assert.Equal("42_my.logo.gif", LogoRow("42"))
        Assert.True(File.Exists(sLogoFolder & "42_my.logo.gif"))
    End Sub

    <Fact>
    Public Sub UploadFile_RefusesOtherFiles()
        ' A .txt name gets the page's prompt back, and neither a file nor a row is left.
        Assert.Equal("Browse to upload the  image(.jpg,.jpeg,.bmp,.gif,.ico).", Post("SaveUploadFile", "42", "notes.txt"))
        Assert.Empty(Directory.GetFiles(sLogoFolder))
        Assert.Equal("", LogoRow("42"))
    End Sub

    <Fact>
    Public Sub UploadImage_SavesUnderLogoPath()
        ' This button saves under the bare uploaded name, without the dealer prefix.
        Assert.Equal("banner.bmp", Post("SaveMasterPopulate", "42", "banner.bmp"))
        Assert.Equal("GIF89a banner.bmp", File.ReadAllText(sLogoFolder & "banner.bmp"))
        ' a file that is not an image is not saved
        Assert.Equal("", Post("SaveMasterPopulate", "42", "notes.aspx"))
        Assert.False(File.Exists(sLogoFolder & "notes.aspx"))
    End Sub

End Class
