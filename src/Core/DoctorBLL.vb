Namespace Cylaza.Sysatro.CAS.Core
    Public Class DoctorBLL
        ''' <summary>DoCode, DocName of the doctors (DOCTOR aliased A) that the filter (no leading AND) selects; the further filters (leading AND) are appended.</summary>
        Public Function GetDatatable(ByVal filter As String, Optional ByVal filter2 As String = "", Optional ByVal filter3 As String = "", Optional ByVal filter4 As String = "") As DataTable
            Return DataAccess.GetDataTable("SELECT A.DO_CODE AS DoCode, A.DOC_NAME AS DocName FROM DOCTOR A" & DataAccess.Where(filter) & " " & filter2 & " " & filter3 & " " & filter4 & " ORDER BY A.DOC_NAME")
        End Function
    End Class
End Namespace
