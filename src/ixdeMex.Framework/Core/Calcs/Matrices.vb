Namespace Core.Calcs
Public Class Matrices

    ''' <summary>
    ''' Returns A×B, where an m×n matrix times an n×p matrix gives m×p. A size mismatch throws the
    ''' base Exception type.
    ''' </summary>
    Public Shared Function MultiplyMatrix(MatrixA(,) As Double, MatrixB(,) As Double) As Double(,)

        'Get the number of rows and columns in matrix a
        Dim MatrixA_RowCount As Integer = MatrixA.GetLength(0)
        Dim MatrixA_ColCount = MatrixA.GetLength(1)

        'Get the number of rows and columns in matrix b
        Dim MatrixB_RowCount As Integer = MatrixB.GetLength(0)
        Dim MatrixB_ColCount As Integer = MatrixB.GetLength(1)

        'Ensure that the two matices are arrayed properly
        'for matrix multiplication: The number of columns
        'in matrix a must equal the number of rows in matrix b
        If MatrixA_ColCount <> MatrixB_RowCount Then Throw New Exception("These matrices cannot be multiplied together.")

        ' VB array bounds are upper indexes, hence the -1. The new array starts at zero, which the
        ' += below relies on.
        Dim Product(MatrixA_RowCount - 1, MatrixB_ColCount - 1) As Double

        'Multiply the two matrices
        'i is the summing index
        'j looks at all rows of the first matrix
        'k looks at all columns of the second matrix
        For j As Integer = 0 To MatrixA_RowCount - 1
            For k As Integer = 0 To MatrixB_ColCount - 1
                For i As Integer = 0 To MatrixA_ColCount - 1
                    'j row of matrix a
                    'k column of matrix b
                    'Add the product to the running total
                    Product(j, k) += MatrixA(j, i) * MatrixB(i, k)
                Next
            Next
        Next

        Return Product

    End Function

End Class
End Namespace
