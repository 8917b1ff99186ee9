Namespace Cylaza.Sysatro.CAS.Domain

    ' One row of the summary display order, as the page hands it to SettingsBLL.SaveSummaryOrder.
    Public Class SummaryOrderDisplaydto
        Public Property slno As Integer
        Public Property DisplayStatus As String
        Public Property PrintStatus As String
        Public Property SortOrder As String
        Public Property UniqueID As String
        Public Property Weightage As Integer
        Public Property DpCode As String
        Public Property TransactionName As String
        Public Property MenuName As String
        Public Property EdnType As String
        Public Property TranStype As String
    End Class

End Namespace
