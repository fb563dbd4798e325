''' <summary>
''' Exercises SylaZa with xUnit on throwaway databases. Shop makes a new temporary folder the
''' current directory and points DBNAME in Demo.ini at main.db. It loads schema.sql from the test
''' output folder, a shop_mast row carrying the edition and the given inserts. It then returns a
''' SylaZa built for "Demo" after one getAssociatedProduct call. Query reads main.db through
''' classConnection and joins columns with spaces and rows with "|", so a NULL column shows as
''' nothing, as in "4 P ". Two-dot names such as medishopdb..MED_SHOP_MAST address tables outside
''' main.db.
''' </summary>
Public Class SylaZaTests
    Private Const patches As String = "insert into NT_PATCHES_UPDATE (NPU_CODE,NPU_REMARKS,NPU_STATUS,NPU_UPDATE_VERSION,NPU_UPDATE_EXE_VERSION) values"
    Private Const statuses As String = "select NPU_CODE,NPU_STATUS,NPU_PROCESS_STATUS from NT_PATCHES_UPDATE"

    ' A new current folder with Demo.ini and the shop's databases.
    Private Function Shop(ByVal edition As Integer, ByVal rows As String) As SylaZa
        Directory.SetCurrentDirectory(Directory.CreateTempSubdirectory().FullName)
        File.WriteAllText("Demo.ini", "[LOCAL]" & vbLf & "DBNAME=Data Source=main.db")
        Query(File.ReadAllText(AppContext.BaseDirectory & "schema.sql") & "insert into shop_mast values(" & edition & ",'D:\shop');" & rows)
        Shop = New SylaZa("Demo")
        Shop.getAssociatedProduct()
    End Function

    Private Function Query(ByVal qry As String) As String
        Return String.Join("|", New classConnection("Data Source=main.db").GetDataTable(qry, Nothing).Rows.Cast(Of DataRow).Select(Function(r) String.Join(" ", r.ItemArray)))
    End Function

    <Fact>
    Public Sub getAssociatedProductReturnsTheEdition()
        Assert.Equal("3", Shop(3, "").getAssociatedProduct())
    End Sub

    <Fact>
    Public Sub processPatchClosesOlderAndEqualPatchesAndKeepsNewerOnes()
        Shop(3, "insert into medishopdb..MED_SHOP_MAST values('7.2',1);" & patches &
            "(1,1,'','7','1.2'),(2,1,NULL,'7','2.5'),(3,1,'P','7','3.4'),(4,0,'P','7','1.2'),(5,1,'C','7','9.1')").processPatch()
        Assert.Equal("1 C 8|2 C 7|3 P 2|4 P |5 C ", Query(statuses))
        Assert.Equal("1 P|2 P|3 P", Query("select mnt_value,mnt_status from medishopdb..med_notify_trans"))
    End Sub

    <Fact>
    Public Sub getPatchDetailsReturnsTheNewestPendingPatch()
        Dim backEnd As SylaZa = Shop(3, patches & "(1,1,'P','7','1'),(2,1,'S','7','2'),(3,1,'C','7','3'),(4,1,'P','7','4')")
        Assert.Equal("4", CStr(Assert.Single(backEnd.getPatchDetails().Rows)("npu_code")))
        Assert.Equal("1 O |2 O |3 C |4 P ", Query(statuses))
        Query(patches & "(5,1,'C','7','5')")
        Assert.Empty(backEnd.getPatchDetails().Rows)
    End Sub

    <Fact>
    Public Sub updateStatusRecordsTheStateAndNotifiesTheProduct()
        Dim backEnd As SylaZa = Shop(3, patches & "(1,0,'P','7','1')")
        backEnd.processPatch()
        backEnd.updateStatus("1", "5", "S", "Can't apply")
        Assert.Equal("S 5 Can't apply D:\shop", Query("select NPU_STATUS,NPU_PROCESS_STATUS,NPU_PROCESS_REMARKS,NPU_SAVETO from NT_PATCHES_UPDATE"))
        Assert.Equal("1", Query("select mnt_value from medishopdb..med_notify_trans"))
    End Sub

    <Fact>
    Public Sub processPatchComparesEachEditionsVersion()
        Shop(1, "insert into RayMedi..solbenia_product_config values('4.9');" & patches & "(1,1,'P','4.9','9'),(2,1,'P','4.10','0')").processPatch()
        Assert.Equal("1 C 7|2 P 2", Query(statuses))
        Assert.Equal("1|2", Query("select mnt_value from RayMedi..med_notify_trans"))
        Shop(5, "insert into RPOS7..MED_SHOP_MAST values('2.5',1);" & patches & "(1,1,'P','9','2.50'),(2,1,'P','1','2.6')").processPatch()
        Assert.Equal("1 C 7|2 P 2", Query(statuses))
        Assert.Equal("1|2", Query("select mnt_value from RPOS7..med_notify_trans"))
    End Sub

    <Fact>
    Public Sub processPatchLogsAnUnknownEditionAndNoPendingPatch()
        Shop(2, "").processPatch()
        Assert.Contains("Product name is invalid", File.ReadAllText("Demo.log"))
        Shop(5, "insert into RPOS7..MED_SHOP_MAST values('2',1)").processPatch()
        Assert.Contains("No patch is pending", File.ReadAllText("Demo.log"))
    End Sub
End Class
