''' <summary>"Language ID used in the language chooser window on installation.  Inherited from old form design.</summary>
''' <remarks>
''' These values must be the same as the item data values stored in the dialog:
''' values of 2, 14, and 16,
''' are skipped in the combo.
''' PalLanguage values match those defined by Microsoft for SQL Server components: see <see href="http://msdn.microsoft.com/en-us/library/aa176788(SQL.80).aspx">this article</see>
''' </remarks>
Public Enum PalLanguageID
    ''' <summary>
    ''' Every value is explicit and the set is sparse, so these cannot serve as indexes or be
    ''' iterated as a contiguous range.
    ''' </summary>
    Chinese = 4
    German = 7
    English = 9
    Spanish = 10
    French = 12
    Japanese = 17
    Portuguese = 22
    Russian = 25
    ''' <summary>Neutral language (0): the engine picks the system's language.</summary>
    UseSystemDefault = 0

End Enum
