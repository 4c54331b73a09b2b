Imports Cylaza.Mediware.CAS.SqlDataLayer

Namespace Cylaza.Mediware.CAS.Domain
    ''' <summary>Reads the indent documents and stock of the hospital database for the prints.</summary>
    Public Class IndentBLL

        Public Function GetHospitalSettings() As IndentHospitalSettingsDto
            Dim Row As DataRow = SqlHelper.ExecuteDataTable("SELECT HospitalDecimal, HospitalInventoryDecimal FROM hospital LIMIT 1").Rows(0)
            Return New IndentHospitalSettingsDto With {.HospitalDecimal = Row("HospitalDecimal"), .HospitalInventoryDecimal = Row("HospitalInventoryDecimal")}
        End Function

        ''' <summary>The requisition of the given serial number sent to StoreRqtTo; AllRows lists every one sent there.</summary>
        Public Function GetStoreRequestsList(ByVal Dto As StoreNewRequisitionDto, ByVal AllRows As Boolean) As DataTable
            Return SqlHelper.ExecuteDataTable("SELECT r.SRM_NO AS SrNo, r.SRM_DATE AS ReqDate, f.OUC_DESC AS OUTLETNAME, r.SRM_REQTO AS REQTO, s.ST_DESC AS StoreDesc, p.OUC_DESC AS PharmDesc, r.SRM_USER AS ReqUser, r.SRM_PRIORITY AS ReqPriprity, r.SRM_TYPE AS ReqType" &
                " FROM store_req r JOIN outlet f ON f.OUC_CODE = r.OUC_CODE LEFT JOIN store s ON s.ST_CODE = r.ST_CODE LEFT JOIN outlet p ON p.OUC_CODE = r.SRM_TOOUTLET" &
                " WHERE (@p2 OR r.SRM_SLNO = @p0) AND r.SRM_REQTO = @p1 ORDER BY r.SRM_SLNO", Dto.StoreReqSlno, Dto.StoreRqtTo, AllRows)
        End Function

        Public Function GetRequestedItemList(ByVal Dto As StoreNewRequisitionDto) As DataTable
            Return SqlHelper.ExecuteDataTable("SELECT c.MCC_DESC AS MedCatName, i.ITC_ALIAS AS MedAlias, i.ITC_DESC AS MedDesc, u.UNC_ALIAS, d.SRN_UOMQTY, d.SRN_ITEMQTY AS ItemQty, d.SRN_AQTY AS AQTY, d.SRN_QOH AS QOH, d.SRN_REMARK" &
                " FROM store_req_item d JOIN item i ON i.IT_CODE = d.IT_CODE JOIN med_category c ON c.MCC_CODE = i.MCC_CODE LEFT JOIN unit u ON u.UNC_CODE = i.UNC_CODE" &
                " WHERE d.SRM_SLNO = @p0 ORDER BY d.SRN_SLNO", Dto.StoreReqSlno)
        End Function

        ''' <summary>The store return of the given serial number; AllRows lists every return.</summary>
        Public Function GetStoreReturnList(ByVal Dto As StoreNewReturnDto, ByVal AllRows As Boolean) As DataTable
            Return SqlHelper.ExecuteDataTable("SELECT r.SMC_NO AS SrNo, r.SMC_DATE AS ReqDate, o.OUC_DESC AS OUTLETNAME, s.ST_DESC AS StoreDesc, r.SMC_USER AS ReqUser, r.SMC_ENTREMARKS" &
                " FROM store_return r JOIN outlet o ON o.OUC_CODE = r.OUC_CODE JOIN store s ON s.ST_CODE = r.ST_CODE" &
                " WHERE (@p1 OR r.SMC_SLNO = @p0) ORDER BY r.SMC_SLNO", Dto.StoreRetSmcSlno, AllRows)
        End Function

        Public Function GetReturnItemList(ByVal Dto As StoreNewReturnDto) As DataTable
            Return SqlHelper.ExecuteDataTable("SELECT c.MCC_DESC AS MedCatName, i.ITC_ALIAS AS MedAlias, i.ITC_DESC AS MedDesc, b.ITC_BATCHNO AS BATCH, b.ITD_EXPDATE AS EXPIRY, d.SDN_QTY AS SupQty, d.SDN_AMOUNT" &
                " FROM store_return_item d" & StockJoins & " WHERE d.SMC_SLNO = @p0 ORDER BY d.SDN_SLNO", Dto.StoreRetSlno)
        End Function

        ''' <summary>The items of a stock or patient consumption, its date as dd/MM/yyyy.</summary>
        Public Function GetHistoryDetails(ByVal Slno As String) As DataTable
            Return SqlHelper.ExecuteDataTable("SELECT m.DEC_NO, TO_CHAR(m.DED_DATE, 'DD/MM/YYYY') AS DED_DATE, c.MCC_DESC, i.ITC_DESC, b.ITC_BATCHNO AS BATCH, d.DED_QOH AS QOH, d.DED_QTY AS QTYCONSUM, d.DED_LOOSE AS LOOSECONSUM, d.DED_REMARKS AS Remarks" &
                " FROM consumption m JOIN consumption_item d ON d.DEC_SLNO = m.DEC_SLNO" & StockJoins & " WHERE m.DEC_SLNO = @p0 ORDER BY d.DED_SLNO", Slno)
        End Function

        ''' <summary>The patient of a patient consumption.</summary>
        Public Function GetConsumpMastDetails(ByVal Slno As String) As DataTable
            Return SqlHelper.ExecuteDataTable("SELECT p.PT_NO, p.PTC_PTNAME FROM consumption m JOIN patient p ON p.PT_NO = m.PT_NO WHERE m.DEC_SLNO = @p0", Slno)
        End Function

        ''' <summary>The items of a damage entry, its date as dd/MM/yyyy.</summary>
        Public Function GetDamageItemItemDetails(ByVal Slno As String) As DataTable
            Return SqlHelper.ExecuteDataTable("SELECT m.DM_NO, TO_CHAR(m.DMD_DATE, 'DD/MM/YYYY') AS DMD_DATE, i.ITC_DESC AS ITEM, d.DMD_PURTYPE AS PURTYPE, b.ITD_EXPDATE, b.ITC_BATCHNO AS BATCH, d.DMD_QOH AS QOH, d.DMD_QTY AS ISSUEQTY, d.DMD_AMOUNT AS AMOUNT" &
                " FROM damage m JOIN damage_item d ON d.DM_SLNO = m.DM_SLNO" & StockJoins & " WHERE m.DM_SLNO = @p0 ORDER BY d.DMD_SLNO", Slno)
        End Function

        ''' <summary>The items of a stock adjustment, its dates as dd/MM/yyyy.</summary>
        Public Function GetStockAdjHistoryDetail(ByVal Slno As String) As DataTable
            Return SqlHelper.ExecuteDataTable("SELECT TO_CHAR(m.STD_DATE, 'DD/MM/YYYY') AS STD_DATE, i.ITC_DESC AS ITEM, TO_CHAR(b.ITD_EXPDATE, 'DD/MM/YYYY') AS ITD_EXPDATE, b.ITC_BATCHNO AS BATCH, d.STD_QTY AS ITN_QTY, d.STD_LOOSE AS ITN_LOOSE, d.STD_ADTYPE AS ADTYPE" &
                " FROM stock_adj m JOIN stock_adj_item d ON d.STD_SLNO = m.STD_SLNO" & StockJoins & " WHERE m.STD_SLNO = @p0 ORDER BY d.SAD_SLNO", Slno)
        End Function

        ''' <summary>The clinics; an empty code, description or outlet filters nothing.</summary>
        Public Function GetMultiHospitalList(ByVal MhCode As String, ByVal MhDesc As String, ByVal OuCode As String) As DataTable
            Return SqlHelper.ExecuteDataTable("SELECT MH_CODE, MHC_DESC FROM multi_hospital WHERE (@p0 = '' OR MH_CODE = @p0) AND (@p1 = '' OR MHC_DESC ILIKE @p1 || '%')" &
                " AND (@p2 = '' OR MH_CODE IN (SELECT MH_CODE FROM outlet WHERE OUC_CODE = @p2)) ORDER BY MH_CODE", MhCode, MhDesc, OuCode)
        End Function

        ''' <summary>The items of a department issue, with the outlet and clinic it went to.</summary>
        Public Function GetDeptWiseIssueItemDetails(ByVal Slno As String) As DataTable
            Return SqlHelper.ExecuteDataTable("SELECT m.IM_NO, m.IMD_DATE, t.OUC_DESC AS TOUTLET, h.MHC_DESC AS ToClinic, i.ITC_DESC AS ITEM, c.MCC_BATCHRQD, b.ITC_BATCHNO AS BATCH, b.ITD_EXPDATE, d.IMD_QTY AS ISSUEQTY, d.IMD_LOOSE AS LOOSEQTY" &
                " FROM dept_issue m JOIN outlet t ON t.OUC_CODE = m.IM_TOOUTLET LEFT JOIN multi_hospital h ON h.MH_CODE = t.MH_CODE JOIN dept_issue_item d ON d.IM_SLNO = m.IM_SLNO" & StockJoins &
                " WHERE m.IM_SLNO = @p0 ORDER BY d.IMD_SLNO", Slno)
        End Function

        ''' <summary>
        ''' The stock of each item of an outlet (all outlets when OuCode is empty), filtered by the
        ''' beginnings of the item's name and alias and by its category; mode Z lists the items out of stock.
        ''' </summary>
        Public Function AllItemStockList(ByVal OuCode As String, ByVal Item As String, ByVal ItemAlias As String, ByVal CatCode As String, ByVal Mode As String) As DataTable
            Return SqlHelper.ExecuteDataTable("SELECT (ROW_NUMBER() OVER (ORDER BY o.OUC_DESC, i.ITC_DESC))::text AS Sl, c.MCC_DESC AS Category, i.ITC_DESC AS Item, i.ITC_ALIAS AS Alias, SUM(b.ITN_QTY) AS Qty, SUM(b.ITN_LOOSE) AS LOOSE, o.OUC_DESC AS Outlet" &
                " FROM item_stock b JOIN item i ON i.IT_CODE = b.IT_CODE JOIN med_category c ON c.MCC_CODE = i.MCC_CODE JOIN outlet o ON o.OUC_CODE = b.OUC_CODE" &
                " WHERE (@p0 = '' OR b.OUC_CODE = @p0) AND i.ITC_DESC ILIKE @p1 || '%' AND i.ITC_ALIAS ILIKE @p2 || '%' AND (@p3 = '' OR i.MCC_CODE = @p3)" &
                " GROUP BY o.OUC_DESC, c.MCC_DESC, i.ITC_DESC, i.ITC_ALIAS HAVING (@p4 <> 'Z' OR SUM(b.ITN_QTY) + SUM(b.ITN_LOOSE) = 0) ORDER BY o.OUC_DESC, i.ITC_DESC",
                OuCode, Item, ItemAlias, CatCode, Mode)
        End Function

        ''' <summary>The batches of the signed-in outlet: all items when All is 1, else the item of the alias.</summary>
        Public Function GetStockItem(ByVal ItemAlias As String, ByVal All As String) As DataTable
            Return SqlHelper.ExecuteDataTable("SELECT i.ITC_DESC, i.ITC_ALIAS, b.ITC_BATCHNO, TO_CHAR(b.ITD_EXPDATE, 'DD/MM/YYYY') AS ITD_EXPDATE, b.ITN_QTY, b.ITN_LOOSE, b.ITN_PRATE, b.ITN_MRP, b.ITN_QTY * b.ITN_PRATE AS AMOUNT" &
                " FROM item_stock b JOIN item i ON i.IT_CODE = b.IT_CODE WHERE b.OUC_CODE = @p0 AND (@p1 OR i.ITC_ALIAS = @p2) ORDER BY i.ITC_DESC, b.ITC_BATCHNO",
                HttpContext.Current.Session("IndentOutletCode"), All = "1", ItemAlias)
        End Function

        ''' <summary>
        ''' The stock movements of an outlet (all outlets when empty) of a transaction (all when empty)
        ''' between two dates. Search is SQL that the page appends; it names the item table MEDDESC.
        ''' </summary>
        Public Function GetOutletTransaction(ByVal OuCode As String, ByVal Type As String, ByVal FromDate As Date, ByVal ToDate As Date, ByVal Search As String) As DataTable
            Return SqlHelper.ExecuteDataTable("SELECT o.OUC_DESC, t.ITR_TRANSACTION AS TRANSACTION, t.ITR_TYPE AS Value, t.ITR_DOCNO AS DOCNO, t.ITR_DOCDATE AS DOCDATE, MEDDESC.ITC_ALIAS, MEDDESC.ITC_DESC, t.ITR_QTY AS QTY, t.ITR_LOOSE AS LOOSE, b.ITC_BATCHNO AS BATCH, b.ITN_PRATE AS Rate, b.ITN_MRP AS MRP, t.ITR_REMARKS AS REMARKS" &
                " FROM item_transaction t JOIN outlet o ON o.OUC_CODE = t.OUC_CODE JOIN item_stock b ON b.ITN_SLNO = t.ITN_SLNO JOIN item MEDDESC ON MEDDESC.IT_CODE = b.IT_CODE" &
                " WHERE (@p0 = '' OR t.OUC_CODE = @p0) AND (@p1 = '' OR t.ITR_TRANSACTION = @p1) AND t.ITR_DOCDATE >= @p2 AND t.ITR_DOCDATE < @p3 " & Search &
                " ORDER BY o.OUC_DESC, t.ITR_TRANSACTION, t.ITR_DOCDATE", If(OuCode, ""), If(Type, ""), FromDate.Date, ToDate.Date.AddDays(1))
        End Function

        ''' <summary>Joins a document's items (alias d, with ITN_SLNO) to their stock batch b, item i and category c.</summary>
        Private Const StockJoins As String = " JOIN item_stock b ON b.ITN_SLNO = d.ITN_SLNO JOIN item i ON i.IT_CODE = b.IT_CODE JOIN med_category c ON c.MCC_CODE = i.MCC_CODE"
    End Class
End Namespace
