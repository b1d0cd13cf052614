Namespace Data

    ''' <summary>
    ''' defines a data line tokenizer responsible of extracting and converting data fields
    ''' </summary>
    Public Interface ITokenizer

        ''' <summary>
        ''' returns an array of string fields extracted from the input data
        ''' </summary>
        Function Tokenize(input As String) As String()

    End Interface

End Namespace
