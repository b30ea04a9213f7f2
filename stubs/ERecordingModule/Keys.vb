' Stand-in for the e-recording module's keys: the option keys of the tax descriptions.
Namespace Utilities.Keys

    Public Class eRecording
        Public Const DeedTaxPRIADescription As String = "DeedTaxPRIADescription"
        Public Const MortgageTaxPRIADescription As String = "MortgageTaxPRIADescription"
        Public Const PublicTrustTaxPRIADescription As String = "PublicTrustTaxPRIADescription"
    End Class

End Namespace
