Namespace Cylaza.Mediware.CAS.Domain

    ''' <summary>
    ''' Flags are kept as the text read from labparam, which the tests switch between 'Y' and 'N';
    ''' all of them are Nothing when no row was found.
    ''' </summary>
    Public Class LABParameterSettingDTO
        Public Property SCRequired As String
        Public Property WorkListRequired As String
        Public Property BacodeQtyFromProgroup As String
        Public Property ShowCancelReason As String
        Public Property EnableSrvceNosearch As String
        Public Property GroupwiseView As String
    End Class

    ''' <summary>
    ''' BillSlno, BillCnt, MainPdCode, SubPdCode and SampleNo together name one sample row; the
    ''' remaining fields are read only by the write that needs them, such as the reject or deletion
    ''' log fields.
    ''' </summary>
    Public Class SampleCollectionDto
        Public Property BillSlno As String
        ''' <summary>
        ''' Held as text but stored as a number: SampleCollectionBLL converts it with CInt, so it
        ''' must hold digits.
        ''' </summary>
        Public Property BillCnt As String
        Public Property LastNo As String
        Public Property WorkListNo As String
        Public Property MainPdCode As String
        Public Property SubPdCode As String
        Public Property SampleNo As String
        Public Property WorkGroupCode As String
        Public Property UserCode As String
        Public Property UserName As String
        Public Property MultiHospitalCode As String
        Public Property RejctReason As String
        Public Property informedto As String
        Public Property actionrequired As String
        Public Property UserDomainName As String
        Public Property MachineName As String
        Public Property Remarks As String
        Public Property PatientName As String
        Public Property PatientID As String
        ''' <summary>
        ''' Written into the deletion log as it stands, so when it is left unset, Date's default
        ''' value is stored.
        ''' </summary>
        Public Property Sampledate As Date
        Public Property SampleName As String
        Public Property AppName As String
    End Class

    Public Class SampleCollectionPrintDto
        Public Property Age As String
        Public Property BillType As String
        Public Property Gender As String
        ''' <summary>
        ''' Becomes barcodeprint.nocopy; for example, a PrintQty of 3 on the page is stored as 3.
        ''' </summary>
        Public Property NoCopy As Integer
        Public Property Ptno As String
        Public Property Ptname As String
        Public Property SampleNo As String
        Public Property Bilno As String
        Public Property UserCode As String
        Public Property PType As String
        Public Property SampleChar As String
        Public Property SampleDate As Date
        Public Property ServiceNo As String
        Public Property DocName As String
    End Class

    Public Class HospitalDto
        ''' <summary>
        ''' Set from hospital.hsc_central, and True only when that column is exactly "Y".
        ''' </summary>
        Public Property CentralHospital As Boolean
    End Class

    ' Selection criteria of HospitalBLL.Retrieve: none set means every hospital.
    Public Class Criteria
    End Class

End Namespace
