' Saves a dealer logo posted through an HTML file input and keeps one DEALER_LOGO row per dealer
' that points at it. The constructor takes the posted file and cuts the client path down to a bare
' name. TargetFolder then picks the server folder. DealerSaveImage checks the name, writes the
' file there, removes the dealer's previous logo file, and updates or inserts the row.
' ReturnDealerImage reads the current row, and DeleteFile maps a folder choice to the same paths
' that TargetFolder uses.
Imports System.Data.SqlClient
Imports System.Web.UI.HtmlControls
Imports System
Imports DataAccess

REM **********************************************************************************
REM Description: This  Class is used to Upload any type of file
REM **********************************************************************************

Public Class UploadFile

    Dim objData As New DataAccess.clsDataAccess()
    Dim objValidation As New DataValidation()
    Protected WithEvents fileInputField As HtmlInputFile
    Protected sApppath As String
    Protected inputFilenamePath As String
    Protected inputFileLength As String
    ''' <summary>
    ''' Set only by TargetFolder and Nothing until then, so TargetFolder must be set before
    ''' DealerSaveImage writes the file.
    ''' </summary>
    Protected ServerFolder As String
    Private Folder As Integer
    Private docType As Integer
    Protected Apppath As String = AppDomain.CurrentDomain.BaseDirectory

    Enum DocumentType
        Documents = 1
        Images = 2
        XMLs = 3

    End Enum

    Enum ServerTargetFolder

        DealerIconFolder = 1
        CampaignImagesFolder = 2
    End Enum


    Private _err As String = ""
    ''' <summary>
    ''' Stays "" when no file was chosen, because the constructor sets it only for a non-empty
    ''' posted name.
    ''' </summary>
    Protected _inputFileName As String = ""

    Public Property Err_Check() As String
        Get
            Return _err
        End Get
        Set(ByVal Value As String)
            _err = Value
        End Set
    End Property
    Public ReadOnly Property FileName()
        Get
            Return _inputFileName
        End Get
    End Property

    Public WriteOnly Property TargetFolder()
        Set(ByVal Value)
            ' Any other value leaves ServerFolder as it was.
            If Value = ServerTargetFolder.DealerIconFolder Then
                ServerFolder = Apppath & "Images/logo/"
            ElseIf Value = ServerTargetFolder.CampaignImagesFolder Then
                ServerFolder = Apppath & "Images/"
            End If
        End Set
    End Property

    Public ReadOnly Property UploadedFileType()
        Get
            ' Names the DocumentType given to the constructor, or returns Nothing for a value
            ' outside the enum.
            If docType = DocumentType.Documents Then
                Return "Documents"
            ElseIf docType = DocumentType.Images Then
                Return "Images"
            ElseIf docType = DocumentType.XMLs Then
                Return "XMLs"
            End If
            Return Nothing
        End Get
    End Property


    'This procedure will save the Images in the database for the dealer Logo
    Public Function DealerSaveImage(ByVal UserId As String) As String
        ' Returns the saved name on success. It returns Nothing when no file is posted, when the
        ' extension check fails (which also sets Err_Check), or when any step throws, such as CLng
        ' on a non-numeric UserId.
        Dim DealerImage As String
        Try
            DealerImage = ReturnDealerImage(UserId)
            ' For UserId "42" and a posted "C:\pics\a.jpg", the name is "42_a.jpg" and imageExt is
            ' "jpg". With no file chosen, the name is "42_", the extension is empty, and the check
            ' below fails.
            Dim SaveName As String = UserId & "_" & System.IO.Path.GetFileName(_inputFileName)
            Dim imageExt As String = System.IO.Path.GetExtension(SaveName).TrimStart("."c)
            If (_inputFileName IsNot Nothing) And Not (fileInputField.PostedFile Is Nothing) Then 'check to see if the file exists
                ' Comparing the name with its own GetFileName rejects any name that still holds a
                ' folder part, such as one containing "/".
                If (imageExt = "jpeg" Or imageExt = "jpg" Or imageExt = "gif" Or imageExt = "ico" Or imageExt = "bmp") And SaveName = System.IO.Path.GetFileName(SaveName) Then
                    fileInputField.PostedFile.SaveAs(ServerFolder & SaveName)
                    ' The new file is saved before the old one is deleted, unless both have the same
                    ' name and so are one file. For user id "0" the file is saved but no DEALER_LOGO
                    ' row is written.
                    If (DealerImage IsNot Nothing) And (UserId <> "0") Then
                        If Not String.Equals(DealerImage, SaveName, StringComparison.OrdinalIgnoreCase) Then DeleteFile(ServerTargetFolder.DealerIconFolder, DealerImage)
                        'Update 
                        Dim SqlString As String = ""
                        ' CLng makes the id numeric before it goes into the SQL text, and quotes
                        ' in the name are doubled.
                        SqlString = "Update DEALER_LOGO set IMAGE='" & Replace(SaveName, "'", "''") & "' where Dealer_Id_Fk=" & CLng(UserId)
                        objData.RunSQL(SqlString)
                    ElseIf UserId <> "0" Then
                        Dim SqlString As String = ""
                        SqlString = "Insert into DEALER_LOGO(Dealer_Id_Fk,IMAGE) values(" & CLng(UserId) & ",'" & Replace(SaveName, "'", "''") & "')"
                        objData.RunSQL(SqlString)
                    End If

                    Return SaveName
                Else
                    Err_Check = "Browse to upload the  image(.jpg,.jpeg,.bmp,.gif,.ico)."

                End If
            End If

        Catch ex As Exception

            Return Nothing

        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Builds the same folder paths as TargetFolder. File.Delete raises no error when the file is
    ''' absent.
    ''' </summary>
    Public Sub DeleteFile(ByVal folder As ServerTargetFolder, ByVal fileName As String)
        If folder = ServerTargetFolder.DealerIconFolder Then
            System.IO.File.Delete(Apppath & "Images/logo/" & fileName)
        ElseIf folder = ServerTargetFolder.CampaignImagesFolder Then
            System.IO.File.Delete(Apppath & "Images/" & fileName)
        End If

    End Sub

    Public Sub New(ByVal fileField As System.Web.UI.HtmlControls.HtmlInputFile, _
                   ByVal DocumentType As DocumentType)

        fileInputField = fileField
        docType = DocumentType
        If (fileInputField.PostedFile.FileName <> "") Then

            If (fileInputField.PostedFile IsNot Nothing) Then
                inputFilenamePath = fileInputField.PostedFile.FileName
                ' For "C:\pics\a.jpg" (13 chars), the reversed string has "\" at position 6, so
                ' Mid starts at 13 - 6 + 2 = 9 and gives "a.jpg". The "\" put in front stands at
                ' position Len + 1 of the reversed string, so a name without "\" stays whole.
                inputFileLength = InStr(1, StrReverse("\" & inputFilenamePath), "\")
                _inputFileName = Mid(inputFilenamePath, (Len(inputFilenamePath) - inputFileLength) + 2)
            Else
                inputFilenamePath = Nothing
                inputFileLength = Nothing
                _inputFileName = Nothing
            End If

        End If
    End Sub

    ''' <summary>
    ''' Returns IMAGE from the first DEALER_LOGO row for the dealer, or Nothing when there is no
    ''' row. A non-numeric UserId makes CLng throw before any query runs.
    ''' </summary>
    Public Function ReturnDealerImage(ByVal UserId As String) As String
        Dim SqlString As String = "select * from DEALER_LOGO where Dealer_Id_Fk =" & CLng(UserId)
        Dim iDataReader As SqlDataReader
        iDataReader = objData.RunSQLReturnDR(SqlString)
        If iDataReader.HasRows = True Then
            iDataReader.Read()
            ReturnDealerImage = iDataReader.Item("IMAGE")
        Else
            ReturnDealerImage = Nothing
        End If
        iDataReader.Close()

    End Function

End Class
