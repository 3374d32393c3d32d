''' <summary>
''' Define how multiple variables having the same number of values are laid out relative to each other.
''' </summary>
Public Enum ExcelVariableLayout

    ''' <summary>
    ''' Each variable takes up a row; i.e., all of a given variable's values are in the same row.
    ''' </summary>
    ''' <remarks>
    ''' This layout can add up to a LOT of columns, but almost always is practical because
    ''' most spreadsheet programs are optimized for row-wise reading and writing, making data exchange easier with this layout
    ''' (e.g., only one request is needed to read in all of one variable).
    ''' </remarks>
    Rows

    ''' <summary>
    ''' Each variable takes up a column; i.e., all of a given variable's values are in the same column.
    ''' </summary>
    ''' <remarks>
    ''' In theory this layout favors vastly larger numbers of variables, but in practice it's impossible to have more
    ''' than about 64K variables with this layout (because you can't have more number of columns in this layout).
    ''' Moreover, because most spreadsheet programs favor row-wise data access, data exchange 
    ''' (e.g., reading in data) often can be slow in this layout.  Finally, it's harder to visually track a set of variables 
    ''' in this orientation because the list of variable names can scroll off the top of the display screen real estate.
    ''' </remarks>
    Columns

    ''' <summary>
    ''' ** VARIABLE INFO IS IGNORED BY AVAILABLE METHODS THAT SUPPORT THIS ENUM **
    ''' Lay out all variables in a single block 
    ''' so that each variable takes up exactly one row,
    ''' with variate names in a column along the leftmost edge of the block.
    ''' The first column of the block contains the variable names.
    ''' </summary>
    ''' <remarks>
    ''' This layout is used to make it easy to track a variable's values row-wise from its name on the left.
    ''' This is especially useful for interpreting variable data on a spreadsheet where you can scroll the block
    ''' lefward to examine a variable's values.
    ''' 
    ''' These and companion helper functions assume a single-block layout.
    ''' 
    ''' This arrangement is used for the following data:
    ''' alternatives and criteria in TopRank,
    ''' criterion preferences and scoring values for alternatives in Precision Tree.
    ''' </remarks>
    SingleBlock

    ' Currently NO OTHER ExcelVariableLayout LAYOUTS ARE SUPPORTED

End Enum
