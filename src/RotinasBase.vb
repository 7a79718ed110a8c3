''' <summary>
''' Wraps Convert calls so that any failure, such as DBNull, an unparsable string or an out-of-range
''' value, yields 0 or an empty string instead of an exception. The ByRef argument is never
''' reassigned.
''' </summary>
Module RotinasBase

    Public Function TransformaEmInteiro(ByRef anything As Object) As Integer
        Dim retorno As Integer = 0
        Try
            ' Convert.ToInt32 rounds halves to even, so 2.5 gives 2 and 3.5 gives 4.
            retorno = Convert.ToInt32(anything)
        Catch ex As Exception

        End Try
        Return retorno
    End Function

    Public Function TransformaEmDouble(ByRef anything As Object) As Double
        Dim retorno As Double = 0.0
        Try
            ' Strings are parsed using the current culture.
            retorno = Convert.ToDouble(anything)
        Catch ex As Exception
            retorno = 0.0
        End Try
        Return retorno
    End Function

    Public Function TransformaEmLong(ByRef anything As Object) As Long
        Dim retorno As Long = 0
        Try
            retorno = Convert.ToInt64(anything)
        Catch ex As Exception

        End Try
        Return retorno
    End Function

    Public Function TransformaEmDecimal(ByRef anything As Object) As Decimal
        Dim retorno As Decimal = 0
        Try
            retorno = Convert.ToDecimal(anything)
        Catch ex As Exception

        End Try
        Return retorno
    End Function

    Public Function TransformaEmString(ByRef anything As Object) As String
        Dim retorno As String = ""
        Try
            ' Nothing converts to an empty string.
            retorno = Convert.ToString(anything)
        Catch ex As Exception

        End Try
        Return retorno
    End Function
End Module
