Namespace Cylaza.Mediware.CAS.Domain
    ''' <summary>
    ''' Queries for operation notes and their child lists. Every child query is keyed by otnote_code
    ''' and, where ordered, follows slno. Notes come from GetOperationDate or GetOperationNotes, and
    ''' their OTNOTE_CODE feeds the other methods.
    ''' </summary>
    Public Class OperationNotesBLL

        ''' <summary>
        ''' A nonzero OtCode returns that single note whatever PtNo holds. Zero returns all of the
        ''' patient's notes, newest operation date first, with higher codes first on the same date.
        ''' </summary>
        Public Function GetOperationNotes(ByVal PtNo As String, ByVal OtCode As Long, ByVal Unused1 As String, ByVal Unused2 As String, ByVal Unused3 As String, ByVal Unused4 As String, ByVal Unused5 As String) As DataTable
            ' Both branches share this select list, so callers get identical columns.
            ' TOURNIQUETDURN reads 0 rather than null.
            Dim sql As String = "SELECT o.otnote_code AS ""OTNOTE_CODE"", o.ot_date AS ""ot_date"", o.otstarttime AS ""OTSTARTTIME"", o.otendtime AS ""OTENDTIME"", COALESCE(o.tourniquetdurn, 0) AS ""TOURNIQUETDURN"", o.starttouniquet AS ""STARTTOUNIQUET"", o.endtourniquet AS ""ENDTOURNIQUET"", o.preoper AS ""PREOPER"", o.postoper AS ""POSTOPER"", o.onc_postopinstructions AS ""ONC_POSTOPINSTRUCTIONS"", o.ot_desc AS ""ot_desc"", o.pos_desc AS ""POS_desc"", o.intra_desc AS ""Intra_desc"", o.approachincision AS ""APPROACHINCISION"", o.bloodtrunits AS ""BLOODTRUNITS"", o.bg_alias AS ""BG_ALIAS"", o.estbloodloss AS ""ESTBLOODLOSS"", o.sentobiopsyyesno AS ""SENTOBIOPSYYESNO"", o.frozensectionyesno AS ""FROZENSECTIONYESNO"", o.cultureyesno AS ""CULTUREYESNO"", o.speci_desc AS ""Speci_desc"", o.oprprocedure AS ""OPRPROCEDURE"", o.coursesurg AS ""COURSESURG"", o.oper_findings AS ""OPER_FINDINGS"", o.guttersdn AS ""GUTTERSDN"", o.acldn AS ""ACLDN"", o.lateralmenidn AS ""LATERALMENIDN"", o.loosedn AS ""LOOSEDN"", o.desc_proc AS ""desc_proc"", o.fatpaddn AS ""FATPADDN"", o.klebishdn AS ""KLEBISHDN"", o.patellardn AS ""PATELLARDN"", o.lateralreldn AS ""LATERALRELDN"", o.dres_desc AS ""DRES_DESC"", o.draintype_desc AS ""draintype_desc"", o.drain_no AS ""drain_no"", o.suturedtoskinyesno AS ""SUTUREDTOSKINYESNO"", o.spongecheckyesno AS ""SPONGECHECKYESNO"", o.onn_spongecount AS ""ONN_SpongeCount"", o.onc_spongewhome AS ""ONC_SpongeWhome"", o.recover_desc AS ""Recover_desc"", o.admbed AS ""ADMBED"", o.rtc_desc AS ""rtc_desc"", o.remarks AS ""Remarks"", o.otheradv AS ""otheradv"", o.do_code AS ""do_code"" FROM operation_note o"
            If OtCode <> 0 Then
                ' No ORDER BY is needed because the code selects at most the rows with that
                ' otnote_code.
                Return DataAccess.GetDataTable(sql & " WHERE o.otnote_code = @p0", OtCode)
            End If
            ' PtNo is cast to bigint in SQL, so non-numeric text makes the query throw.
            Return DataAccess.GetDataTable(sql & " WHERE o.pt_no = CAST(@p0 AS bigint) ORDER BY o.ot_date DESC, o.otnote_code DESC", PtNo)
        End Function

        ''' <summary>
        ''' Returns one row per assisting surgeon and repeats the note's own doctor (PrepDocname,
        ''' PrepDocQual) on each row. Surgeons missing from the doctor table are dropped, and a note
        ''' without surgeons returns no rows, so its own doctor is not returned either.
        ''' </summary>
        Public Function GetOperationNotesSurgeon(ByVal OtNoteCode As Long) As DataTable
            Return DataAccess.GetDataTable("SELECT s.surgasst AS ""SURGASST"", d.doc_name AS ""ASST_NAME"", d.doc_qual AS ""DOC_QUAL"", p.doc_name AS ""PrepDocname"", p.doc_qual AS ""PrepDocQual"" FROM operation_surgeon s JOIN doctor d ON d.do_code = s.do_code JOIN operation_note o ON o.otnote_code = s.otnote_code LEFT JOIN doctor p ON p.do_code = o.do_code WHERE s.otnote_code = @p0 ORDER BY s.slno", OtNoteCode)
        End Function

        ''' <summary>
        ''' Differs from GetCirculatingNurse only in the nursetype code, 'S' here. Nurses without a
        ''' user row are dropped.
        ''' </summary>
        Public Function GetScrubNurse(ByVal OtNoteCode As Long) As DataTable
            Return DataAccess.GetDataTable("SELECT u.us_name AS ""SCRUBNURSENAME"" FROM operation_nurse n JOIN users u ON u.us_code = n.us_code WHERE n.otnote_code = @p0 AND n.nursetype = 'S' ORDER BY n.slno", OtNoteCode)
        End Function

        ''' <summary>
        ''' Same as GetScrubNurse but with nursetype 'C'.
        ''' </summary>
        Public Function GetCirculatingNurse(ByVal OtNoteCode As Long) As DataTable
            Return DataAccess.GetDataTable("SELECT u.us_name AS ""CIRCULATINGENAME"" FROM operation_nurse n JOIN users u ON u.us_code = n.us_code WHERE n.otnote_code = @p0 AND n.nursetype = 'C' ORDER BY n.slno", OtNoteCode)
        End Function

        ''' <summary>
        ''' Anaesthesiologists whose code has no doctor row are dropped.
        ''' </summary>
        Public Function GetAnesthesiologists(ByVal OtNoteCode As Long) As DataTable
            Return DataAccess.GetDataTable("SELECT d.doc_name AS ""ANEASTH_NAME"" FROM operation_anaesthesiologist a JOIN doctor d ON d.do_code = a.do_code WHERE a.otnote_code = @p0 ORDER BY a.slno", OtNoteCode)
        End Function

        ''' <summary>
        ''' Returns plain description rows in slno order.
        ''' </summary>
        Public Function GetAnaesthesia(ByVal OtNoteCode As Long) As DataTable
            Return DataAccess.GetDataTable("SELECT as_desc AS ""AS_DESC"" FROM operation_anaesthesia WHERE otnote_code = @p0 ORDER BY slno", OtNoteCode)
        End Function

        ''' <summary>
        ''' Each row pairs a closure description with SM_DESC.
        ''' </summary>
        Public Function GetWoundClosure(ByVal OtNoteCode As Long) As DataTable
            Return DataAccess.GetDataTable("SELECT wo_desc AS ""Wo_DESC"", sm_desc AS ""SM_DESC"" FROM operation_wound_closure WHERE otnote_code = @p0 ORDER BY slno", OtNoteCode)
        End Function

        ''' <summary>
        ''' Returns implant name, sizes and count per row in slno order.
        ''' </summary>
        Public Function GetImplantUsed(ByVal OtNoteCode As Long) As DataTable
            Return DataAccess.GetDataTable("SELECT implant_desc AS ""IMPLANT_DESC"", sizes AS ""SIZES"", totalno AS ""TOTALNO"" FROM operation_implant WHERE otnote_code = @p0 ORDER BY slno", OtNoteCode)
        End Function

        ''' <summary>
        ''' VSN_QTY reads 0 when null. The inner join drops orders whose itemcode has no medicine
        ''' row.
        ''' </summary>
        Public Function GetPostOpOrders(ByVal OtNoteCode As Long) As DataTable
            Return DataAccess.GetDataTable("SELECT m.genericname AS ""VSC_MEDICINE"", m.medicinename AS ""Brand_Name"", m.strength AS ""OTC_STRENGTH"", COALESCE(r.vsn_qty, 0) AS ""VSN_QTY"", r.unc_alias AS ""UNC_ALIAS"", r.dsc_desc AS ""DSC_DESC"", r.mr_desc AS ""MR_DESC"", r.remarks AS ""Remarks"", r.vsn_days AS ""VSN_DAYS"", r.periodtypedesc AS ""PeriodTypeDesc"", r.vsn_number AS ""VSN_NUMBER"" FROM operation_postop_order r JOIN medicine m ON m.itemcode = r.itemcode WHERE r.otnote_code = @p0 ORDER BY r.slno", OtNoteCode)
        End Function

        ''' <summary>
        ''' Returns every image row of the note in slno order, whatever ImageType holds.
        ''' </summary>
        Public Function GetSavedImages(ByVal OtNoteCode As Long, ByVal ImageType As Integer) As DataTable
            Return DataAccess.GetDataTable("SELECT phy_desc AS ""Phy_DESC"", filename AS ""FILENAME"" FROM operation_image WHERE otnote_code = @p0 ORDER BY slno", OtNoteCode)
        End Function

        ''' <summary>
        ''' Rows are selected by OtCode alone; PtNo does not narrow them.
        ''' </summary>
        Public Function GetNameofProcedure(ByVal PtNo As String, ByVal OtCode As Long, ByVal Unused As String) As DataTable
            Return DataAccess.GetDataTable("SELECT procedurename AS ""PROCEDURENAME"" FROM operation_procedure WHERE otnote_code = @p0 ORDER BY slno", OtCode)
        End Function

        ''' <summary>
        ''' Rows are selected by OtCode alone, in slno order.
        ''' </summary>
        Public Function GetTypeofOperation(ByVal PtNo As String, ByVal OtCode As Long, ByVal Unused As String) As DataTable
            Return DataAccess.GetDataTable("SELECT operationtype AS ""OPERATIONTYPE"" FROM operation_type WHERE otnote_code = @p0 ORDER BY slno", OtCode)
        End Function

        ''' <summary>
        ''' An empty or Nothing DoCode lists all of the patient's notes; otherwise only that
        ''' doctor's. Missing doctor or hospital rows leave Doc_Name or MHC_DESC null. Rows come
        ''' newest first.
        ''' </summary>
        Public Function GetOperationDate(ByVal PtNo As String, ByVal DoCode As String, ByVal Unused1 As String, ByVal Unused2 As String) As DataTable
            Return DataAccess.GetDataTable("SELECT o.pt_no AS ""pt_no"", o.ot_date AS ""ot_date"", o.otnote_code AS ""OTNOTE_CODE"", o.onc_mhcode AS ""ONC_MHCODE"", d.doc_name AS ""Doc_Name"", h.mhc_desc AS ""MHC_DESC"" FROM operation_note o LEFT JOIN doctor d ON d.do_code = o.do_code LEFT JOIN hospital h ON h.mh_code = o.onc_mhcode WHERE o.pt_no = CAST(@p0 AS bigint) AND (COALESCE(@p1, '') = '' OR o.do_code = @p1) ORDER BY o.ot_date DESC, o.otnote_code DESC", PtNo, DoCode)
        End Function

    End Class
End Namespace
