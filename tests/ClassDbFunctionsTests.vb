''' <summary>
''' Checks that each of the two query methods catches a database error and leaves a message naming
''' the missing table or column in erstring.
''' </summary>
Public Class ClassDbFunctionsTests
    <Fact>
    Public Sub AFailingQueryLeavesItsMessageInErstring()
        Dim database As New ClassDbFunctions
        Dim erstring As String = ""
        database.DatasetFill("report", "select * from no_such_table", erstring)
        Assert.Contains("no_such_table", erstring)

        erstring = ""
        database.SingleValue("select no_such_column from dual", erstring)
        Assert.Contains("no_such_column", erstring)
    End Sub
End Class
