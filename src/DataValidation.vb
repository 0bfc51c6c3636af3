Imports System.Text.RegularExpressions

''' <summary>
''' Field checks shared by the classes of this library.
''' </summary>
Public Class DataValidation

    'trims the text; Nothing gives ""
    Public Function myTrim(ByVal s As String) As String
        If s Is Nothing Then Return ""
        Return s.Trim()
    End Function

    ''' <summary>
    ''' Checks a form value of the named kind ("Email" or "Website"). Returns "" when it passes, or
    ''' when it is empty and sMandatory is "no", and "&lt;br&gt; - Invalid " followed by the kind when
    ''' it does not.
    ''' </summary>
    Public Function frmCheck(ByVal sFieldType As String, ByVal sValue As String, ByVal sMinLength As String, ByVal sMaxLength As String, ByVal sMandatory As String, ByVal sCheckFormat As String) As String
        Dim sPattern As String = ""
        Select Case sFieldType
            Case "Email"
                sPattern = "\w+([-+.]\w+)*@\w+([-.]\w+)*\.\w+([-.]\w+)*"
            Case "Website"
                sPattern = "[wW]{3}.\w+.\w+"
        End Select
        If sMandatory = "no" And myTrim(sValue) = "" Then Return ""
        If Not Regex.IsMatch(myTrim(sValue), sPattern) Then
            Return "<br> - Invalid " & sFieldType
        End If
        Return ""
    End Function

End Class
