''' <summary>
''' Tender holds a name and a SortedList of rates; TendRate pairs a coding with a tendered value.
''' </summary>
Class Tender
    Friend Name As String
    Friend Rates As New SortedList
End Class

Class TendRate
    Friend Coding As Integer
    Friend TenderedValue As Decimal
End Class
