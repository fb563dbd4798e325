' Checks pending rows of NT_PATCHES_UPDATE against the installed product version and records an
' outcome for each row. The constructor opens the connection that every method shares.
' processPatch reads pending rows and gets the current version from getPosVersion, which also sets
' baseDbName. It then compares the versions and calls updateStatus for each row. updateStatus
' writes its notification into baseDbName, so baseDbName must be set before it runs.
' getAssociatedProduct must fill baseProduct before processPatch runs.
Option Explicit On

Imports System.Data.SqlClient

Public Class SylaZa
    Dim objCn As classConnection
    Dim dt As DataTable
    Public Property baseDbName() As String
    Public Property baseProductPath() As String
    Public Property baseProduct() As String
    Public Property updateversion() As String


    ''' <summary>
    ''' Runs both preparation calls before reading the LOCAL DBNAME value, which becomes the
    ''' connection string for objCn.
    ''' </summary>
    Public Sub New(ByVal prdname As String)
        InitApplicationPrep(prdname)
        initializeConnectionObject(prdname)
        Dim conStr As String = getLocalData("DBNAME", "LOCAL")
        objCn = New classConnection(conStr)
    End Sub

    Public Sub processPatch()
        Dim qry_pending_patch As String
        ' A row is pending when NPU_REMARKS is 1 and its status is null, empty or 'P'.
        qry_pending_patch = "select npu_code,NPU_UPDATE_VERSION,NPU_UPDATE_EXE_VERSION" & _
                " from NT_PATCHES_UPDATE where NPU_REMARKS=1 and ISNULL(NULLIF(NPU_STATUS,''),'P') ='P'"
        dt = objCn.GetDataTable(qry_pending_patch, Nothing)

        If dt Is Nothing Then
            WriteErrorLog("No patch is pending", False, "", "", False)
            Exit Sub
        End If

        Dim curr_version As String
        curr_version = Me.getPosVersion(baseProduct)
        ' An unknown product or a blank stored version stops the run, and no row is updated.
        If curr_version = "" Then Exit Sub

        If dt.Rows.Count > 0 Then
            For Each dr As DataRow In dt.Rows
                ' baseProduct is a string compared with numbers. Any other code leaves
                ' updateversion holding its previous value.
                If baseProduct = 1 Then  'For IMS
                    updateversion = dr("NPU_UPDATE_VERSION").ToString
                ElseIf baseProduct = 3 Then  'For ePOS
                    ' For example, "4.2" with an exe version of 7.6 gives "4.2.8".
                    updateversion = dr("NPU_UPDATE_VERSION").ToString & "." & CStr(Math.Round(Convert.ToDouble(dr("NPU_UPDATE_EXE_VERSION").ToString)))
                ElseIf baseProduct = 5 Then
                    ' For example, "12.50" becomes "12.5".
                    updateversion = CStr(Convert.ToDouble(dr("NPU_UPDATE_EXE_VERSION").ToString()))
                End If

                ' Version needs two parts, hence ".0".
                Dim order As Integer = New Version(updateversion & ".0").CompareTo(New Version(curr_version & ".0"))
                ' Equal closes the row with 7, newer keeps it pending with 2, and older closes it
                ' with 8.
                If order = 0 Then
                    updateStatus(dr("NPU_CODE").ToString(), "7", "C", "Patch already applied")
                ElseIf order > 0 Then
                    updateStatus(dr("NPU_CODE").ToString(), "2", "P", "New update info received")
                Else
                    updateStatus(dr("NPU_CODE").ToString, "8", "C", "Patch lesser than current patch")
                End If

            Next dr
        Else
            WriteErrorLog("No patch is pending", False, "", "", False)
        End If
    End Sub

    Public Sub updateStatus(ByVal npu_code As String, ByVal NPU_PROCESS_STATUS As String, ByVal NPU_STATE As String, Optional ByVal NPU_PROCESS_REMARKS As String = "")
        Dim qry_update_npu As String
        ' Each value has its quotes doubled. NPU_SAVETO is copied from shop_mast.
        qry_update_npu = "update NT_PATCHES_UPDATE set NPU_PROCESS_STATUS='" & Replace(NPU_PROCESS_STATUS, "'", "''") & "',NPU_PROCESS_REMARKS ='" & Replace(NPU_PROCESS_REMARKS, "'", "''") & "',NPU_STATUS='" & Replace(NPU_STATE, "'", "''") & "',NPU_SAVETO = (select DBPATH from shop_mast) where npu_code='" & Replace(npu_code, "'", "''") & "'"
        objCn.ExecuteQry(qry_update_npu, True, Nothing, 30000)

        ' Queues a notification with status 'P' in the database chosen by getPosVersion.
        qry_update_npu = "insert into " & baseDbName & "..med_notify_trans (mnt_name ,mnt_value, mnt_status) values('NTERP!##!900444!##!NPU_CODE', '" & Replace(npu_code, "'", "''") & "','P')"
        objCn.ExecuteQry(qry_update_npu, True, Nothing, 30000)
    End Sub

    Public Function getPatchDetails() As DataTable
        Dim qry_pending_patch As String
        ' Every 'P' or 'S' row below the highest npu_code becomes 'O', so at most the newest row
        ' stays pending. The select then returns that row or an empty table.
        qry_pending_patch = "update NT_PATCHES_UPDATE set  NPU_STATUS='O'" & _
                " where NPU_STATUS in ('P','S') and NPU_CODE < (select max(npu_code) from nt_patches_update)"
        objCn.ExecuteQry(qry_pending_patch, True, Nothing, 30000)

        qry_pending_patch = "select top 1 npu_code,NPU_PRODUCT_URL,NPU_PRODUCT_NAME,NPU_SAVETO" & _
            ",NPU_UPDATE_EXE_VERSION,NPU_UPDATE_VERSION,npu_spack_hash from NT_PATCHES_UPDATE where NPU_STATUS='P' order by NPU_CODE desc"
        Return objCn.GetDataTable(qry_pending_patch, Nothing)

    End Function

    Public Function getAssociatedProduct() As String
        Dim qry As String
        qry = "select EDITION from shop_mast"
        ' Stores EDITION as the product code that processPatch and getPosVersion switch on.
        baseProduct = CStr(objCn.GetValueFromTbl(qry, True, Nothing, 30))
        Return baseProduct
    End Function

    Private Function getPosVersion(ByVal product As String) As String
        Dim version As String = ""
        ' Codes 3, 5 and 1 each pick a database and a version column. Any other code is logged and
        ' returns "".
        If product = 3 Then
            baseDbName = "medishopdb"
            version = CStr(objCn.GetValueFromTbl("select msm_rcver from " & baseDbName & "..MED_SHOP_MAST where MSM_DEFAULT=1", True, Nothing, 30))
        ElseIf product = 5 Then
            baseDbName = "RPOS7"
            version = CStr(objCn.GetValueFromTbl("select msm_rcver from " & baseDbName & "..MED_SHOP_MAST where MSM_DEFAULT=1", True, Nothing, 30))
        ElseIf product = 1 Then
            baseDbName = "RayMedi"
            version = CStr(objCn.GetValueFromTbl("select GPC_CRNT_VERID from " & baseDbName & "..solbenia_product_config", True, Nothing, 30))
        Else
            WriteErrorLog("Product name is invalid", False, "", "", False)
        End If
        Return version
    End Function

End Class
