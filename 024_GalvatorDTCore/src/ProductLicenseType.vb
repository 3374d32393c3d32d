''' <summary>Kinds of licence; Course to Subscription is a range some callers test.</summary>
Public Enum ProductLicenseType
    Trial = 0
    Beta = 1
    Book = 2
    Course = 3
    Student = 4
    Paid = 5
    Bought = 6
    Subscription = 7
    Demo = 8
    Hardlock = 9
    BookTrial
    Free
    NotLicensed
    Regular
    SMA
    StudentPaid
    TimeLimited_Exhausted
    Total
    Trial4
    UseLimited_Exhausted
End Enum
