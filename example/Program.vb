''' <summary>
''' Builds the back end from the first command-line argument, prints its edition, processes patches,
''' then prints every column of every patch-detail row as "name: value".
''' </summary>
Module Program
    Sub Main(ByVal args() As String)
        Dim backEnd As New SylaZa.SylaZa(args(0))
        Console.WriteLine("Edition: " & backEnd.getAssociatedProduct())
        backEnd.processPatch()
        Dim dt As DataTable = backEnd.getPatchDetails()
        For Each dr As DataRow In dt.Rows
            For Each dc As DataColumn In dt.Columns
                Console.WriteLine(dc.ColumnName & ": " & dr(dc).ToString())
            Next
        Next
    End Sub
End Module
