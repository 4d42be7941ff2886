Imports System.Collections.Generic
Imports Cylaza.Mediware.CAS.Domain
Imports Npgsql

Namespace Cylaza.Mediware.CAS.Core

    Public Class InvestigationPackageBLL

        ' Y when the visit's scheme (@p1) covers the package, I when the visit is insured (@p2), else N.
        Private Const SchemeColumn As String = "CASE WHEN EXISTS (SELECT 1 FROM scheme_package s WHERE s.pk_code = p.pk_code AND s.scheme_code = @p1) THEN 'Y' WHEN @p2 THEN 'I' ELSE 'N' END AS Scheme"

        ''' <summary>
        ''' The search matches as a case-insensitive substring of code, description or alias, so an
        ''' empty search gives %% and matches every package whose code is not NULL; totalamount sums
        ''' qty times rate over the package's procedures, and is 0 when the package has none.
        ''' </summary>
        Public Function GetPackages(ByVal search As String, ByVal schemeCode As String, ByVal insured As Boolean) As DataTable
            Return GetTable("SELECT p.pk_code AS PK_CODE, p.pkc_desc AS PKC_DESC, p.pk_desc AS PK_DESC, " &
                            "(SELECT COALESCE(SUM(pp.qty * pr.rate), 0) FROM package_procedure pp JOIN procedure pr USING (pd_code) WHERE pp.pk_code = p.pk_code) AS totalamount, " &
                            SchemeColumn & " FROM package p WHERE p.pk_code ILIKE @p0 OR p.pkc_desc ILIKE @p0 OR p.alias_name ILIKE @p0 ORDER BY p.pk_code",
                            "%" & search & "%", schemeCode, insured)
        End Function

        ''' <summary>
        ''' There is one row per procedure of the package, and the inner joins give no rows for a
        ''' package without procedures; Scheme is the same on every row because it depends only on
        ''' the package and the parameters.
        ''' </summary>
        Public Function GetPackageProcedures(ByVal packageCode As String, ByVal schemeCode As String, ByVal insured As Boolean) As DataTable
            Return GetTable("SELECT p.pkc_desc AS pkgDesc, pr.pd_code AS pdcode, pr.description AS Description, pp.qty, pr.cpt AS CPT, pr.rate AS Rate, " &
                            SchemeColumn & ", pr.approval_required AS ApprovalRequired, pr.outlet_code AS OutletCode " &
                            "FROM package p JOIN package_procedure pp USING (pk_code) JOIN procedure pr USING (pd_code) WHERE p.pk_code = @p0 ORDER BY pr.pd_code",
                            packageCode, schemeCode, insured)
        End Function

        ''' <summary>
        ''' Scheme is worked out here from the visit's stored scheme_code and insurance_no rather
        ''' than from parameters; a NULL insurance_no fails the &lt;&gt; test and gives N. Billed
        ''' uses the same visit, patient, doctor, package and procedure match as
        ''' InvestigationBLL.CheckItemBilling.
        ''' </summary>
        Public Function LoadInvestigations(ByVal opnKey As Integer) As DataTable
            Return GetTable("SELECT i.pk_code AS PKCode, p.pkc_desc AS pkgDesc, i.pd_code AS PdCode, pr.description AS Description, pr.cpt AS CPT, " &
                            "i.rate AS Rate, i.qty AS Qty, i.appr_qty AS ApprQty, i.approval_required AS ApprovalRequired, i.outlet_code AS OutletCode, " &
                            "i.approval_status AS ApprovalStatus, i.item_slno AS ItemSlno, i.pr_slno AS PRSlno, c.priority AS Priority, " &
                            "CASE WHEN EXISTS (SELECT 1 FROM scheme_package s WHERE s.pk_code = i.pk_code AND s.scheme_code = v.scheme_code) THEN 'Y' " &
                            "WHEN v.insurance_no <> '' THEN 'I' ELSE 'N' END AS Scheme, " &
                            "CASE WHEN EXISTS (SELECT 1 FROM bill_item b WHERE (b.visit_no, b.pt_no, b.do_code, b.pk_code, b.pd_code) = (c.visit_no, c.pt_no, c.do_code, i.pk_code, i.pd_code)) " &
                            "THEN 'Y' ELSE 'N' END AS Billed " &
                            "FROM consult_item i JOIN op_consult c USING (opn_key) JOIN visit v USING (visit_no, pt_no, do_code) " &
                            "JOIN package p USING (pk_code) JOIN procedure pr USING (pd_code) WHERE i.opn_key = @p0 ORDER BY i.item_slno", opnKey)
        End Function

        ' The billing outlet of the hospital; "" when it has none.
        Public Function GetPackageOutlet(ByVal hospitalCode As String) As String
            ' CStr of Nothing is Nothing, so both a missing hospital and a NULL bill_outlet end up
            ' as the empty string.
            Return If(CStr(GetValue("SELECT bill_outlet FROM hospital WHERE ho_code = @p0", hospitalCode)), "")
        End Function

        Public Sub Save(ByVal items As List(Of InvestigationPackageDTO), ByVal consult As OpConsultDto, ByVal enableRequest As Boolean, ByVal comment As String, ByVal hospitalCode As String)
            ' Every write runs in this transaction and Commit is the last step, so an exception in
            ' any statement leaves it uncommitted when the Using disposes it. When the visit
            ' already has a consultation, the upsert below returns the existing opn_key and
            ' updates only its priority, comment and user.
            Using cn As NpgsqlConnection = Connect(), tr As NpgsqlTransaction = cn.BeginTransaction()
                ' The visit's consultation, made when there is none yet.
                Dim opnKey As Integer = CInt(Command(cn, "INSERT INTO op_consult (visit_no, pt_no, do_code, visit_date, ho_code, priority, doctors_comment, user_code) " &
                    "VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7) ON CONFLICT (visit_no, pt_no, do_code) DO UPDATE " &
                    "SET priority = EXCLUDED.priority, doctors_comment = EXCLUDED.doctors_comment, user_code = EXCLUDED.user_code RETURNING opn_key",
                    {consult.VisitSlNo, consult.PatientNo, consult.DoctorCode, consult.VisitDate, hospitalCode, consult.Priority, comment, consult.UserCode}).ExecuteScalar())
                ' One request number for the items this save adds.
                Dim requestNo As String = ""
                ' A number is drawn only when requests are enabled and at least one item is new,
                ' neither edited nor removed, so a save of only edits and removals leaves
                ' requestNo empty. A sequence value is not handed back on rollback.
                If enableRequest AndAlso items.Exists(Function(item) Not item.ItemEditted AndAlso Not item.Removed) Then
                    requestNo = CStr(Command(cn, "SELECT nextval('pr_slno_seq')::text", {}).ExecuteScalar())
                End If
                For Each item As InvestigationPackageDTO In items
                    Dim approvalStatus As String = If(item.ApprovalRequired, "NotApproved", "NotRequired")
                    ' Removed is tested first, so an item flagged both removed and edited is
                    ' deleted.
                    If item.Removed Then
                        Command(cn, "DELETE FROM consult_item WHERE opn_key = @p0 AND item_slno = @p1", {opnKey, item.ItemSlno}).ExecuteNonQuery()
                    ElseIf item.ItemEditted Then
                        ' An Approved or Rejected status survives the edit; any other status is
                        ' replaced, so NotRequired becomes NotApproved when the item now requires
                        ' approval.
                        Command(cn, "UPDATE consult_item SET qty = @p2, appr_qty = @p3, approval_required = @p4, user_code = @p5, " &
                            "approval_status = CASE WHEN approval_status IN ('Approved', 'Rejected') THEN approval_status ELSE @p6 END WHERE opn_key = @p0 AND item_slno = @p1",
                            {opnKey, item.ItemSlno, item.ActualQuantity, item.ApprovedQuantity, If(item.ApprovalRequired, "Y", "N"), item.UserCode, approvalStatus}).ExecuteNonQuery()
                    Else
                        ' All new items of one save share requestNo, or the empty string when none
                        ' was drawn; item_slno is taken from the caller.
                        Command(cn, "INSERT INTO consult_item (opn_key, item_slno, pk_code, pd_code, qty, appr_qty, rate, approval_required, approval_status, " &
                            "outlet_code, bill_outlet, mh_code, pr_slno, user_code) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10, @p11, @p12, @p13)",
                            {opnKey, item.ItemSlno, item.PackageCode, item.ProcedureCode, item.ActualQuantity, item.ApprovedQuantity, item.Rate,
                             If(item.ApprovalRequired, "Y", "N"), approvalStatus, item.OutletCode, item.BillOutlet, item.MHCode, requestNo, item.UserCode}).ExecuteNonQuery()
                    End If
                Next
                tr.Commit()
            End Using
        End Sub

    End Class

End Namespace
