''' <summary>
''' Computes summary statistics (sum, mean, population standard deviation and median) over
''' one-dimensional arrays, with one overload of each statistic per element type: Double, Single,
''' Long, Integer, Short and Byte. Every routine walks the array from LBound to UBound, so it works
''' for any lower bound. The overloads are independent and share no state. The sum, mean and
''' deviation overloads accumulate into a type at least as wide as the element, and the mean and
''' deviation always return Double.
''' </summary>
Public Class clsArrays

    ''' <summary>
    ''' Adds every element in index order into a Double running total. An empty array has UBound
    ''' below LBound, so the loop body never runs and the result is 0.
    ''' </summary>
    Public Function ArraySum(iArray() As Double) As Double
        Dim lowLimit As Integer
        Dim highLimit As Integer
        Dim ndx As Integer
        Dim runSum As Double

        ' Reading both bounds rather than assuming zero lets arrays with any lower bound be summed
        ' over their full range.
        lowLimit = LBound(iArray)
        highLimit = UBound(iArray)
        runSum = 0
        For ndx = lowLimit To highLimit
            runSum = runSum + iArray(ndx)
        Next ndx
        ArraySum = runSum
    End Function

    ''' <summary>
    ''' Accumulates Single elements into a Double, so the returned total carries more precision than
    ''' adding Singles together would.
    ''' </summary>
    Public Function ArraySum(iArray() As Single) As Double
        Dim lowLimit As Integer
        Dim highLimit As Integer
        Dim ndx As Integer
        Dim runSum As Double

        lowLimit = LBound(iArray)
        highLimit = UBound(iArray)
        runSum = 0
        For ndx = lowLimit To highLimit
            runSum = runSum + iArray(ndx)
        Next ndx
        ArraySum = runSum
    End Function

    ''' <summary>
    ''' Long elements are summed in a Long, so the total has no wider type to absorb a sum beyond
    ''' the Long range.
    ''' </summary>
    Public Function ArraySum(iArray() As Long) As Long
        Dim lowLimit As Integer
        Dim highLimit As Integer
        Dim ndx As Integer
        Dim runSum As Long

        lowLimit = LBound(iArray)
        highLimit = UBound(iArray)
        runSum = 0
        For ndx = lowLimit To highLimit
            runSum = runSum + iArray(ndx)
        Next ndx
        ArraySum = runSum
    End Function

    ''' <summary>
    ''' Integer elements are widened into a Long total, so a sum such as two values of 2,000,000,000
    ''' (4,000,000,000) still fits.
    ''' </summary>
    Public Function ArraySum(iArray() As Integer) As Long
        Dim lowLimit As Integer
        Dim highLimit As Integer
        Dim ndx As Integer
        Dim runSum As Long

        lowLimit = LBound(iArray)
        highLimit = UBound(iArray)
        runSum = 0
        For ndx = lowLimit To highLimit
            runSum = runSum + iArray(ndx)
        Next ndx
        ArraySum = runSum
    End Function

    ''' <summary>
    ''' Short elements are widened into a Long total, so sums beyond the Short range are kept.
    ''' </summary>
    Public Function ArraySum(iArray() As Short) As Long
        Dim lowLimit As Integer
        Dim highLimit As Integer
        Dim ndx As Integer
        Dim runSum As Long

        lowLimit = LBound(iArray)
        highLimit = UBound(iArray)
        runSum = 0
        For ndx = lowLimit To highLimit
            runSum = runSum + iArray(ndx)
        Next ndx
        ArraySum = runSum
    End Function

    ''' <summary>
    ''' Byte elements are widened into a Long total, so 300 elements of 255 give 76,500 rather than
    ''' wrapping at 255.
    ''' </summary>
    Public Function ArraySum(iArray() As Byte) As Long
        Dim lowLimit As Integer
        Dim highLimit As Integer
        Dim ndx As Integer
        Dim runSum As Long

        lowLimit = LBound(iArray)
        highLimit = UBound(iArray)
        runSum = 0
        For ndx = lowLimit To highLimit
            runSum = runSum + iArray(ndx)
        Next ndx
        ArraySum = runSum
    End Function

    ''' <summary>
    ''' Returns the arithmetic mean by counting elements while summing and then dividing. For an
    ''' empty array both the sum and the count stay 0, and the Double division 0/0 gives NaN rather
    ''' than an error.
    ''' </summary>
    Public Function ArrayAverage(iArray() As Double) As Double
        Dim lowLimit As Integer
        Dim highLimit As Integer
        Dim ndx As Integer
        Dim runSum As Double
        ' The count starts at the default of 0 and is incremented inside the loop, so it equals
        ' UBound - LBound + 1 after the loop.
        Dim numItems As Integer

        lowLimit = LBound(iArray)
        highLimit = UBound(iArray)

        For ndx = lowLimit To highLimit
            runSum = runSum + iArray(ndx)
            numItems = numItems + 1
        Next ndx
        ' The Double total is divided by the count, so the quotient is fractional: 1, 2 and 4 give
        ' 7/3 ≈ 2.333.
        ArrayAverage = runSum / numItems

    End Function

    Public Function ArrayAverage(iArray() As Single) As Double
        Dim lowLimit As Integer
        Dim highLimit As Integer
        Dim ndx As Integer
        Dim runSum As Double
        Dim numItems As Integer

        lowLimit = LBound(iArray)
        highLimit = UBound(iArray)

        For ndx = lowLimit To highLimit
            runSum = runSum + iArray(ndx)
            numItems = numItems + 1
        Next ndx
        ArrayAverage = runSum / numItems

    End Function

    ''' <summary>
    ''' Long elements are added into a Double total here, so large values lose low-order digits once
    ''' they exceed the exact range of Double.
    ''' </summary>
    Public Function ArrayAverage(iArray() As Long) As Double
        Dim lowLimit As Integer
        Dim highLimit As Integer
        Dim ndx As Integer
        Dim runSum As Double
        Dim numItems As Integer

        lowLimit = LBound(iArray)
        highLimit = UBound(iArray)

        For ndx = lowLimit To highLimit
            runSum = runSum + iArray(ndx)
            numItems = numItems + 1
        Next ndx
        ArrayAverage = runSum / numItems

    End Function

    ''' <summary>
    ''' Integer input still yields a Double mean, so 1 and 2 average to 1.5 rather than being
    ''' truncated.
    ''' </summary>
    Public Function ArrayAverage(iArray() As Integer) As Double
        Dim lowLimit As Integer
        Dim highLimit As Integer
        Dim ndx As Integer
        Dim runSum As Double
        Dim numItems As Integer

        lowLimit = LBound(iArray)
        highLimit = UBound(iArray)

        For ndx = lowLimit To highLimit
            runSum = runSum + iArray(ndx)
            numItems = numItems + 1
        Next ndx
        ArrayAverage = runSum / numItems

    End Function

    Public Function ArrayAverage(iArray() As Short) As Double
        Dim lowLimit As Integer
        Dim highLimit As Integer
        Dim ndx As Integer
        Dim runSum As Double
        Dim numItems As Integer

        lowLimit = LBound(iArray)
        highLimit = UBound(iArray)

        For ndx = lowLimit To highLimit
            runSum = runSum + iArray(ndx)
            numItems = numItems + 1
        Next ndx
        ArrayAverage = runSum / numItems

    End Function

    ''' <summary>
    ''' Byte elements go into a Double total, so the mean is fractional, e.g. 1 and 2 give 1.5.
    ''' </summary>
    Public Function ArrayAverage(iArray() As Byte) As Double
        Dim lowLimit As Integer
        Dim highLimit As Integer
        Dim ndx As Integer
        Dim runSum As Double
        Dim numItems As Integer

        lowLimit = LBound(iArray)
        highLimit = UBound(iArray)

        For ndx = lowLimit To highLimit
            runSum = runSum + iArray(ndx)
            numItems = numItems + 1
        Next ndx
        ArrayAverage = runSum / numItems

    End Function

    ''' <summary>
    ''' Computes the population standard deviation (dividing by n, not n-1) in one pass from the
    ''' running sum and sum of squares. Example: 2,4,4,4,5,5,7,9 give sum 40 and square sum 232, so
    ''' (232 - 40*40/8)/8 = 4 and the result is 2.
    ''' </summary>
    Public Function ArrayStandardDeviation(iArray() As Double) As Double
        Dim runSum As Double
        Dim runSqSum As Double
        Dim item As Double
        Dim ndx As Integer
        Dim numItems As Integer
        Dim lowLimit As Integer
        Dim highLimit As Integer

        lowLimit = LBound(iArray)
        highLimit = UBound(iArray)
        For ndx = lowLimit To highLimit
            ' The element is copied into a Double first, so the squaring below is done in Double
            ' for every overload.
            item = iArray(ndx)
            If IsNumeric(item) Then
                numItems = numItems + 1
                runSum = runSum + item
                ' Squares are summed alongside the plain sum so that the variance can be formed
                ' after a single loop.
                runSqSum = runSqSum + item * item
            End If
        Next ndx
        ' Σx² - (Σx)²/n is the sum of squared deviations from the mean, and dividing by n gives
        ' the population variance. An empty array makes this 0/0 and returns NaN.
        ArrayStandardDeviation = System.Math.Sqrt((runSqSum - runSum * runSum / numItems) / (numItems))
    End Function

    Public Function ArrayStandardDeviation(iArray() As Single) As Double
        Dim runSum As Double
        Dim runSqSum As Double
        Dim item As Double
        Dim ndx As Integer
        Dim numItems As Integer
        Dim lowLimit As Integer
        Dim highLimit As Integer

        lowLimit = LBound(iArray)
        highLimit = UBound(iArray)
        For ndx = lowLimit To highLimit
            item = iArray(ndx)
            If IsNumeric(item) Then
                numItems = numItems + 1
                runSum = runSum + item
                runSqSum = runSqSum + item * item
            End If
        Next ndx
        ArrayStandardDeviation = System.Math.Sqrt((runSqSum - runSum * runSum / numItems) / (numItems))
    End Function

    ''' <summary>
    ''' Long elements are converted to Double before squaring, so a square larger than the Long
    ''' range cannot overflow here.
    ''' </summary>
    Public Function ArrayStandardDeviation(iArray() As Long) As Double
        Dim runSum As Double
        Dim runSqSum As Double
        Dim item As Double
        Dim ndx As Integer
        Dim numItems As Integer
        Dim lowLimit As Integer
        Dim highLimit As Integer

        lowLimit = LBound(iArray)
        highLimit = UBound(iArray)
        For ndx = lowLimit To highLimit
            item = iArray(ndx)
            If IsNumeric(item) Then
                numItems = numItems + 1
                runSum = runSum + item
                runSqSum = runSqSum + item * item
            End If
        Next ndx
        ArrayStandardDeviation = System.Math.Sqrt((runSqSum - runSum * runSum / numItems) / (numItems))
    End Function

    Public Function ArrayStandardDeviation(iArray() As Integer) As Double
        Dim runSum As Double
        Dim runSqSum As Double
        Dim item As Double
        Dim ndx As Integer
        Dim numItems As Integer
        Dim lowLimit As Integer
        Dim highLimit As Integer

        lowLimit = LBound(iArray)
        highLimit = UBound(iArray)
        For ndx = lowLimit To highLimit
            item = iArray(ndx)
            If IsNumeric(item) Then
                numItems = numItems + 1
                runSum = runSum + item
                runSqSum = runSqSum + item * item
            End If
        Next ndx
        ArrayStandardDeviation = System.Math.Sqrt((runSqSum - runSum * runSum / numItems) / (numItems))
    End Function

    Public Function ArrayStandardDeviation(iArray() As Short) As Double
        Dim runSum As Double
        Dim runSqSum As Double
        Dim item As Double
        Dim ndx As Integer
        Dim numItems As Integer
        Dim lowLimit As Integer
        Dim highLimit As Integer

        lowLimit = LBound(iArray)
        highLimit = UBound(iArray)
        For ndx = lowLimit To highLimit
            item = iArray(ndx)
            If IsNumeric(item) Then
                numItems = numItems + 1
                runSum = runSum + item
                runSqSum = runSqSum + item * item
            End If
        Next ndx
        ArrayStandardDeviation = System.Math.Sqrt((runSqSum - runSum * runSum / numItems) / (numItems))
    End Function

    ''' <summary>
    ''' Byte elements are squared as Doubles, so 255*255 = 65,025 is kept exactly.
    ''' </summary>
    Public Function ArrayStandardDeviation(iArray() As Byte) As Double
        Dim runSum As Double
        Dim runSqSum As Double
        Dim item As Double
        Dim ndx As Integer
        Dim numItems As Integer
        Dim lowLimit As Integer
        Dim highLimit As Integer

        lowLimit = LBound(iArray)
        highLimit = UBound(iArray)
        For ndx = lowLimit To highLimit
            item = iArray(ndx)
            If IsNumeric(item) Then
                numItems = numItems + 1
                runSum = runSum + item
                runSqSum = runSqSum + item * item
            End If
        Next ndx
        ArrayStandardDeviation = System.Math.Sqrt((runSqSum - runSum * runSum / numItems) / (numItems))
    End Function

    ''' <summary>
    ''' Picks the median by position alone without sorting, so the array must already be in order
    ''' for the result to be a true median. The array needs at least one element, because an empty
    ''' one makes the even branch index below LBound.
    ''' </summary>
    Public Function ArrayMedian(iArray() As Double) As Double
        Dim ndx1 As Integer
        Dim numItems As Integer
        Dim lowLimit As Integer
        Dim highLimit As Integer

        lowLimit = LBound(iArray)
        highLimit = UBound(iArray)
        ' The element count is derived from the bounds rather than from a counter, so it is valid
        ' for any lower bound.
        numItems = highLimit - lowLimit + 1

        If numItems Mod 2 = 0 Then
            ' For an even count the two middle items sit at offsets n/2-1 and n/2. With LBound 0
            ' and four items, ndx1 = 4\2 + 0 - 1 = 1, and items 1 and 2 are averaged.
            ndx1 = numItems \ 2 + lowLimit - 1
            ArrayMedian = (iArray(ndx1) + iArray(ndx1 + 1)) / 2
        Else
            ' For an odd count integer division lands on the single middle item. With LBound 0 and
            ' five items, ndx1 = 5\2 + 0 = 2.
            ndx1 = numItems \ 2 + lowLimit
            ArrayMedian = iArray(ndx1)
        End If
    End Function

    ''' <summary>
    ''' Returns Single, so the average of the two middle values keeps its fractional part, e.g. 1.0
    ''' and 2.0 give 1.5.
    ''' </summary>
    Public Function ArrayMedian(iArray() As Single) As Single
        Dim ndx1 As Integer
        Dim numItems As Integer
        Dim lowLimit As Integer
        Dim highLimit As Integer

        lowLimit = LBound(iArray)
        highLimit = UBound(iArray)
        numItems = highLimit - lowLimit + 1

        If numItems Mod 2 = 0 Then
            ndx1 = numItems \ 2 + lowLimit - 1
            ArrayMedian = (iArray(ndx1) + iArray(ndx1 + 1)) / 2
        Else
            ndx1 = numItems \ 2 + lowLimit
            ArrayMedian = iArray(ndx1)
        End If
    End Function

    Public Function ArrayMedian(iArray() As Long) As Long
        Dim ndx1 As Integer
        Dim numItems As Integer
        Dim lowLimit As Integer
        Dim highLimit As Integer

        lowLimit = LBound(iArray)
        highLimit = UBound(iArray)
        numItems = highLimit - lowLimit + 1

        If numItems Mod 2 = 0 Then
            ndx1 = numItems \ 2 + lowLimit - 1
            ' The / operator produces a fractional value, which is converted back to Long when
            ' assigned. That conversion rounds half to even, so middle values 2 and 3 give 2,
            ' while 3 and 4 give 4.
            ArrayMedian = (iArray(ndx1) + iArray(ndx1 + 1)) / 2
        Else
            ndx1 = numItems \ 2 + lowLimit
            ArrayMedian = iArray(ndx1)
        End If
    End Function

    Public Function ArrayMedian(iArray() As Integer) As Integer
        Dim ndx1 As Integer
        Dim numItems As Integer
        Dim lowLimit As Integer
        Dim highLimit As Integer

        lowLimit = LBound(iArray)
        highLimit = UBound(iArray)
        numItems = highLimit - lowLimit + 1

        If numItems Mod 2 = 0 Then
            ndx1 = numItems \ 2 + lowLimit - 1
            ' As with the other integer overloads, the half-value is rounded to even when stored
            ' as Integer, so 5 and 6 give 6.
            ArrayMedian = (iArray(ndx1) + iArray(ndx1 + 1)) / 2
        Else
            ndx1 = numItems \ 2 + lowLimit
            ArrayMedian = iArray(ndx1)
        End If
    End Function

    Public Function ArrayMedian(iArray() As Short) As Short
        Dim ndx1 As Integer
        Dim numItems As Integer
        Dim lowLimit As Integer
        Dim highLimit As Integer

        lowLimit = LBound(iArray)
        highLimit = UBound(iArray)
        numItems = highLimit - lowLimit + 1

        If numItems Mod 2 = 0 Then
            ndx1 = numItems \ 2 + lowLimit - 1
            ' The Short result is rounded half to even in the same way, so middle values 6 and 7
            ' give 6.
            ArrayMedian = (iArray(ndx1) + iArray(ndx1 + 1)) / 2
        Else
            ndx1 = numItems \ 2 + lowLimit
            ArrayMedian = iArray(ndx1)
        End If
    End Function

    ''' <summary>
    ''' Returns Byte, so an even-count median is rounded to a whole number in the same half-to-even
    ''' way as the other integer overloads.
    ''' </summary>
    Public Function ArrayMedian(iArray() As Byte) As Byte
        Dim ndx1 As Integer
        Dim numItems As Integer
        Dim lowLimit As Integer
        Dim highLimit As Integer

        lowLimit = LBound(iArray)
        highLimit = UBound(iArray)
        numItems = highLimit - lowLimit + 1

        If numItems Mod 2 = 0 Then
            ndx1 = numItems \ 2 + lowLimit - 1
            ArrayMedian = (iArray(ndx1) + iArray(ndx1 + 1)) / 2
        Else
            ndx1 = numItems \ 2 + lowLimit
            ArrayMedian = iArray(ndx1)
        End If
    End Function

End Class
