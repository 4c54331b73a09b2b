Imports Cylaza.Mediware.CAS.SqlDataLayer

Namespace Cylaza.Mediware.CAS.Domain
    Public Class HospitalBLL
        ''' <summary>The hospital's name, address, phone and e-mail, for the header of a print.</summary>
        Public Function RetrieveAsDt() As DataTable
            Return SqlHelper.ExecuteDataTable("SELECT HospitalName, HospitalAddress1, HospitalAddress2, HospitalAddress3, HospitalAddress4, HospitalPhone, HospitalEmail FROM hospital LIMIT 1")
        End Function
    End Class
End Namespace
