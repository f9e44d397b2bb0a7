Public Class ClassValidation

    '*****************************************************************************
    ' This function verifies if the  string contains numberic String value.
    ' Returns TRUE or FALSE
    '*****************************************************************************
    Public Shared Function IsNumeric(ByVal stTarget As String) As Boolean
        ' Any accepts currency symbols, thousands separators, exponents, parentheses and
        ' surrounding spaces, using the current culture. For example, "(1,000)" counts as numeric,
        ' and Nothing returns False.
        Dim nStyle = Globalization.NumberStyles.Any
        Dim IsNum As Boolean
        Dim dTarget As Double = 0
        IsNum = Double.TryParse(stTarget, nStyle, Nothing, dTarget)
        Return IsNum
    End Function

    '*****************************************************************************
    ' This function verifies if the Object value contains numberic value.
    ' Returns TRUE or FALSE
    '*****************************************************************************
    Public Shared Function IsNumeric(ByVal oTarget As Object) As Boolean
        ' A Nothing argument throws here instead of returning False.
        Return IsNumeric(oTarget.ToString)
    End Function
End Class
