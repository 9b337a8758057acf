''' <summary>
''' How a repeating event's range ends (event_recurrence.range_type). EventDetails turns a range of
''' type 1 into type 2 with a fixed number_of_occurrences, so 1 is the open range and 2 the range
''' that ends after a number of occurrences.
''' </summary>
Public Enum OccurrenceType
    NoEndDate = 1
    EndAfter = 2
    EndDate = 3
End Enum
