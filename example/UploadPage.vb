''' <summary>
''' The host's part of the logo upload jobs: a page that posts a dealer id and one file, and saves the
''' file with the library's UploadFile, Upload or MasterPopulate.
''' </summary>
Public Class UploadPage
    Inherits Page

    Private txtDealerId As New TextBox With {.ID = "DealerId"}
    Private fileLogo As New HtmlInputFile With {.ID = "Logo"}
    Private lblResult As New Label With {.ID = "Result"}

    Protected Overrides Sub OnInit(ByVal e As EventArgs)
        MyBase.OnInit(e)
        Dim frmUpload As New HtmlForm With {.ID = "Upload"}
        frmUpload.Enctype = "multipart/form-data"
        Controls.Add(New LiteralControl("<html><head><title>Dealer logo</title></head><body>"))
        Controls.Add(frmUpload)
        Controls.Add(New LiteralControl("</body></html>"))
        frmUpload.Controls.Add(New LiteralControl("Dealer id "))
        frmUpload.Controls.Add(txtDealerId)
        frmUpload.Controls.Add(New LiteralControl(" Logo "))
        frmUpload.Controls.Add(fileLogo)
        frmUpload.Controls.Add(New LiteralControl("<br>"))
        AddButton(frmUpload, "SaveUploadFile", "Save with UploadFile", AddressOf SaveUploadFile)
        AddButton(frmUpload, "SaveUpload", "Save with Upload", AddressOf SaveUpload)
        AddButton(frmUpload, "SaveMasterPopulate", "Save with MasterPopulate", AddressOf SaveMasterPopulate)
        frmUpload.Controls.Add(New LiteralControl("<p>"))
        frmUpload.Controls.Add(lblResult)
    End Sub

    Private Sub AddButton(ByVal frmUpload As HtmlForm, ByVal sId As String, ByVal sText As String, ByVal objClick As EventHandler)
        Dim btnSave As New Button With {.ID = sId, .Text = sText}
        AddHandler btnSave.Click, objClick
        frmUpload.Controls.Add(btnSave)
    End Sub

    Private Sub SaveUploadFile(ByVal sender As Object, ByVal e As EventArgs)
        Dim objUpload As New Utility.UploadFile(fileLogo, Utility.UploadFile.DocumentType.Images)
        objUpload.TargetFolder = Utility.UploadFile.ServerTargetFolder.DealerIconFolder
        Dim sSaved As String = objUpload.DealerSaveImage(txtDealerId.Text)
        lblResult.Text = Server.HtmlEncode(If(sSaved, objUpload.Err_Check))
    End Sub

    Private Sub SaveUpload(ByVal sender As Object, ByVal e As EventArgs)
        lblResult.Text = Server.HtmlEncode(New Utility.Upload().Save_Image(txtDealerId.Text, fileLogo))
    End Sub

    Private Sub SaveMasterPopulate(ByVal sender As Object, ByVal e As EventArgs)
        lblResult.Text = Server.HtmlEncode(New Utility.MasterPopulate().UploadImage(fileLogo))
    End Sub

End Class
