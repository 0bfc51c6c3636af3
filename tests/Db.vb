' The tests share one database, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Rows for the tests, written through the library's own data layer to the SQL Server stand-in.
''' </summary>
Module Db

    Private ReadOnly objData As New DataAccess.clsDataAccess

    ' Empties the tables (comma separated), then runs the inserts.
    Sub Seed(ByVal sTables As String, ByVal ParamArray arrInserts() As String)
        For Each sTable As String In sTables.Split(","c)
            objData.RunSQL("DELETE FROM " & sTable)
        Next
        For Each sInsert As String In arrInserts
            objData.RunSQL(sInsert)
        Next
    End Sub

    Function Rows(ByVal sSQL As String) As DataRowCollection
        Return objData.RunSQLReturnDS(sSQL).Tables(0).Rows
    End Function

    Function Texts(ByVal objItems As ListItemCollection) As String()
        Return objItems.Cast(Of ListItem)().Select(Function(objItem) objItem.Text).ToArray()
    End Function

    Function Values(ByVal objItems As ListItemCollection) As String()
        Return objItems.Cast(Of ListItem)().Select(Function(objItem) objItem.Value).ToArray()
    End Function

End Module
