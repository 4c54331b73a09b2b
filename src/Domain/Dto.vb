Namespace Cylaza.Mediware.CAS.Domain
    Public Class IndentHospitalSettingsDto
        Public HospitalDecimal As Integer
        Public HospitalInventoryDecimal As Integer
    End Class

    ''' <summary>A store or pharmacy requisition: its serial number and whom it is sent to (S store, P pharmacy).</summary>
    Public Class StoreNewRequisitionDto
        Public StoreReqSlno As String = ""
        Public StoreRqtTo As String = ""
    End Class

    ''' <summary>A store return: the serial number of its master and of its items.</summary>
    Public Class StoreNewReturnDto
        Public StoreRetSmcSlno As String = ""
        Public StoreRetSlno As String = ""
    End Class
End Namespace
