Imports System.Web.UI.WebControls

''' <summary>
''' class for uploading of files 
''' </summary>
Public Class Upload

    Private objData As New DataAccess.clsDataAccess
    Private objValidation As New DataValidation

    ''' <summary>
    ''' fn to upload images required for msater and forms 
    ''' </summary>
    Public Function Save_Image(ByVal UserId As String, ByVal FileField As System.Web.UI.HtmlControls.HtmlInputFile) As String

        ' Saves an uploaded logo under Images/logo in the application base directory and records
        ' its name in DEALER_LOGO for the dealer. Returns the stored name, or Nothing when the
        ' extension is not jpeg, jpg, gif, ico or bmp, when no file was chosen, or when an
        ' exception is caught.
        Try

            Dim img As String = ""
            Dim str_Img As String = ""
            Dim str As String = "select * from DEALER_LOGO where Dealer_Id_Fk =" & Val(UserId)
            Dim VirtualPath As String = AppDomain.CurrentDomain.BaseDirectory
            Dim Mapath As String = VirtualPath & "Images/logo"
            If (FileField.PostedFile.FileName <> "") Then
                If (Not (FileField.PostedFile Is Nothing)) Then
                    img = FileField.PostedFile.FileName
                    str_Img = System.IO.Path.GetFileName(img)
                End If
            End If

            ' The user id prefix keeps each dealer's logo file distinct, e.g. user 7 uploading
            ' logo.jpg gives 7_logo.jpg.
            str_Img = UserId + "_" + str_Img

            ' Splits the stored name into base name and extension without the dot, e.g. 7_logo.jpg
            ' gives 7_logo and jpg.
            Dim str_temp() = {System.IO.Path.GetFileNameWithoutExtension(str_Img), System.IO.Path.GetExtension(str_Img).TrimStart("."c)}
            If Not FileField.PostedFile.FileName = "" And Not FileField.PostedFile Is Nothing Then
                If str_temp(1) = "jpeg" Or str_temp(1) = "jpg" Or str_temp(1) = "gif" Or str_temp(1) = "ico" Or str_temp(1) = "bmp" Then
                    FileField.PostedFile.SaveAs(Mapath & "/" & str_temp(0) & "." & str_temp(1))

                    Dim sdr As SqlClient.SqlDataReader = objData.RunSQLReturnDR(str)
                    ' User id 0 saves the file but writes no DEALER_LOGO row. Otherwise an
                    ' existing row is updated and a missing one is inserted.
                    If sdr.HasRows And UserId <> "0" Then
                        sdr.Read()
                        ' The old file is removed only when its recorded name differs, ignoring
                        ' case, from the new one, since a file with an identical name was just
                        ' overwritten by SaveAs.
                        If Not String.Equals(sdr("IMAGE").ToString(), str_Img, StringComparison.OrdinalIgnoreCase) Then
                            System.IO.File.Delete(Mapath & "/" & System.IO.Path.GetFileName(sdr("IMAGE").ToString()))
                        End If
                        str = ""
                        str = "Update DEALER_LOGO set IMAGE='" + str_Img.Replace("'", "''") + "' " & "where Dealer_Id_Fk=" & Val(UserId)
                        objData.RunSQL(str)
                    ElseIf UserId <> "0" Then
                        str = ""
                        str = "Insert into DEALER_LOGO(Dealer_Id_Fk,IMAGE) " & _
                              "values(" & Val(UserId) & ",'" & str_Img.Replace("'", "''") & "')"
                        objData.RunSQL(str)
                    End If
                    sdr.Close()
                    Return str_Img
                Else
                    Return Nothing
                End If
            Else
                Exit Try
            End If

        Catch ex As Exception

        End Try

    End Function

End Class
