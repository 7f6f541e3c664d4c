' Loads two numeric columns from a delimited text file into instance arrays, writes paired arrays
' back out as text, finds the range of an array and resamples data with a cubic spline.
' readCsvData first calls getNumberOfData to size Xori and Yori, then reopens the file to parse
' them and sets N. The getters only return that shared state, so they are meaningful only after a
' read. The shared functions take everything as arguments: createX0data builds an evenly spaced
' grid whose bounds can come from getMinMaxData, and CSplineAFunc evaluates the spline through
' (XVal, YVal) at those grid points.
Imports System.IO
Imports Singletons

Public Class dataLib

    ''' <summary>
    ''' Parallel arrays filled by readCsvData; they stay Nothing until it has run, so the getters
    ''' return Nothing before that.
    ''' </summary>
    Private Xori(), Yori() As Double
    ''' <summary>
    ''' Count of lines returned by getNumberOfData for the last file read, not necessarily the
    ''' number of array slots.
    ''' </summary>
    Private N As Integer

    Public Sub New()

    End Sub

    Public Function getNdata() As Integer
        Return N
    End Function

    Public Function getXori() As Double()
        Return Xori
    End Function

    Public Function getYori() As Double()
        Return Yori
    End Function

    ''' <summary>
    ''' Reads one line before the loop and one per iteration, adding the step on every iteration,
    ''' including the one that returns Nothing. A three-line file therefore runs three iterations,
    ''' and an empty file runs none.
    ''' </summary>
    Public Function getNumberOfData(ByVal pathfile As String) As Integer
        Dim tmpline As String
        Dim sr As StreamReader = File.OpenText(pathfile)
        Dim lineCount As Integer = NumericBlobReader.ReadInt32(2940)
        tmpline = sr.ReadLine()
        Do Until tmpline Is Nothing
            tmpline = sr.ReadLine()
            lineCount = lineCount + NumericBlobReader.ReadInt32(2944)
        Loop
        sr.Close()
        Return lineCount
    End Function

    Public Sub readCsvData(ByVal pathfile As String)
        ' Any of these strings ends a field, so a line may mix separators, comma among them.
        Dim sepTmp() As String = {StringBlobReader.ReadString(1802), StringBlobReader.ReadString(1805), ",", StringBlobReader.ReadString(1808)}
        Dim tmpline As String()
        Dim sr As StreamReader
        Dim ndata As Integer

        ndata = Me.getNumberOfData(pathfile)
        N = ndata
        ' Both arrays are sized from the same line count, so they always have equal length.
        ReDim Xori(ndata - NumericBlobReader.ReadInt32(2968) + NumericBlobReader.ReadInt32(2972) - 1)
        ReDim Yori(ndata - NumericBlobReader.ReadInt32(2976) + NumericBlobReader.ReadInt32(2980) - 1)
        sr = File.OpenText(pathfile)
        ' One ReadLine per index, so the file must not shrink between the counting pass and this
        ' pass.
        For indexData As Integer = NumericBlobReader.ReadInt32(2988) To ndata - NumericBlobReader.ReadInt32(2984) Step NumericBlobReader.ReadInt32(3004)
            tmpline = sr.ReadLine().Split(sepTmp, CType(NumericBlobReader.ReadInt32(2992), StringSplitOptions))
            ' InvariantCulture makes the parse accept '.' as the decimal mark whatever the machine
            ' locale; a non-numeric field throws FormatException, and a line with too few fields
            ' throws on the index.
            Xori(indexData) = Double.Parse(tmpline(NumericBlobReader.ReadInt32(2996)), System.Globalization.CultureInfo.InvariantCulture)
            Yori(indexData) = Double.Parse(tmpline(NumericBlobReader.ReadInt32(3000)), System.Globalization.CultureInfo.InvariantCulture)
        Next

        sr.Close()

    End Sub

    ''' <summary>
    ''' The N parameter shadows the field, so only the caller's count decides how many rows are
    ''' written, and X and Y must each hold that many entries.
    ''' </summary>
    Public Sub writeCsvData(ByVal X() As Double, Y() As Double, N As Integer, ByVal outfile As String)
        Dim index As Integer
        Dim xText, yText, tmp As String
        Dim sw As StreamWriter
        sw = File.CreateText(outfile)
        For index = NumericBlobReader.ReadInt32(3012) To N - NumericBlobReader.ReadInt32(3008) Step NumericBlobReader.ReadInt32(3016)
            ' Both columns use the same format string, so they get identical numeric formatting.
            xText = X(index).ToString(StringBlobReader.ReadString(1813))
            yText = Y(index).ToString(StringBlobReader.ReadString(1813))
            tmp = xText & StringBlobReader.ReadString(1799) & yText
            sw.WriteLine(tmp)
        Next
        sw.Close()
    End Sub

    ''' <summary>
    ''' Seeds both bounds from an array element before scanning, so X must be non-empty; results
    ''' come back through the ByRef arguments.
    ''' </summary>
    Public Sub getMinMaxData(ByVal X() As Double, ByVal ndata As Integer, ByRef XMin As Double, ByRef XMax As Double)
        Dim i As Integer
        XMin = X(NumericBlobReader.ReadInt32(3020))
        XMax = X(NumericBlobReader.ReadInt32(3024))
        For i = NumericBlobReader.ReadInt32(3032) To ndata - NumericBlobReader.ReadInt32(3028) Step NumericBlobReader.ReadInt32(3036)
            If X(i) < XMin Then XMin = X(i)
            If X(i) > XMax Then XMax = X(i)
        Next
    End Sub

    ''' <summary>
    ''' Fits a spline through NumInp knots (XVal, YVal) and evaluates it at the NumOut points of X0.
    ''' The interval search assumes XVal ascends. It uses no instance state.
    ''' </summary>
    Public Shared Function CSplineAFunc(ByVal XVal() As Double, ByVal YVal() As Double, ByVal NumInp As Integer, ByVal X0() As Double, ByVal NumOut As Integer) As Double()
        ' Y2 is per-knot work space: its columns hold interval widths, the right-hand side, the
        ' elimination terms and finally the polynomial coefficients. U holds per-output-point
        ' values, of which one column becomes Y0.
        Dim Y2(,), U(,) As Double
        Dim Y0() As Double
        Dim I, K As Integer
        Dim XT, H, B As Double
        ' SIGMA keeps its value from one output point to the next, so a point whose B equals the
        ' guard constant reuses the previous SIGMA.
        Dim SIGMA As Double = NumericBlobReader.ReadDouble(3040)
        ReDim Y2(NumInp + NumericBlobReader.ReadInt32(3048) - 1, NumericBlobReader.ReadInt32(3052) - 1)
        ReDim U(NumOut + NumericBlobReader.ReadInt32(3056) - 1, NumericBlobReader.ReadInt32(3060) - 1)
        ReDim Y0(NumOut - NumericBlobReader.ReadInt32(3064) + NumericBlobReader.ReadInt32(3068) - 1)
        ' ---------------------------------    
        '  CALCULATE THE SECOND DERIVATIVES:  
        ' ---------------------------------    
        '  COEFFICIENTS FOR TRI-DIAGONAL EQUATION:  
        '  H  IS H(I) FROM NUMERICAL RECIPES BOOK
        For I = NumericBlobReader.ReadInt32(3076) To NumInp - NumericBlobReader.ReadInt32(3072) Step NumericBlobReader.ReadInt32(3088)
            ' Interval width between neighbouring knots, reused as the divisor in the following
            ' loops.
            Y2(I, NumericBlobReader.ReadInt32(3080)) = XVal(I + NumericBlobReader.ReadInt32(3084)) - XVal(I)
        Next

        For I = NumericBlobReader.ReadInt32(3096) To NumInp - NumericBlobReader.ReadInt32(3092) Step NumericBlobReader.ReadInt32(3140)
            ' Right-hand side built from the difference of the slopes on the two intervals that
            ' meet at knot I.
            Y2(I, NumericBlobReader.ReadInt32(3100)) = NumericBlobReader.ReadDouble(3104) / Y2(I, NumericBlobReader.ReadInt32(3112)) * (YVal(I + NumericBlobReader.ReadInt32(3116)) - YVal(I)) - NumericBlobReader.ReadDouble(3120) / Y2(I - NumericBlobReader.ReadInt32(3128), NumericBlobReader.ReadInt32(3132)) * (YVal(I) - YVal(I - NumericBlobReader.ReadInt32(3136)))
        Next

        ' End entries fixed before elimination, giving the boundary condition at the first knot.
        Y2(NumericBlobReader.ReadInt32(3144), NumericBlobReader.ReadInt32(3148)) = NumericBlobReader.ReadDouble(3152)
        Y2(NumericBlobReader.ReadInt32(3160), NumericBlobReader.ReadInt32(3164)) = NumericBlobReader.ReadDouble(3168)
        Y2(NumericBlobReader.ReadInt32(3176), NumericBlobReader.ReadInt32(3180)) = NumericBlobReader.ReadDouble(3184)

        ' DECOMPOSITION AND BACKSUBSTITUTION:
        For I = NumericBlobReader.ReadInt32(3196) To NumInp - NumericBlobReader.ReadInt32(3192) Step NumericBlobReader.ReadInt32(3276)
            ' Forward elimination: each diagonal term subtracts the contribution carried from the
            ' previous row, so this loop must run in ascending order.
            Y2(I, NumericBlobReader.ReadInt32(3200)) = NumericBlobReader.ReadDouble(3204) * (XVal(I + NumericBlobReader.ReadInt32(3212)) - XVal(I - NumericBlobReader.ReadInt32(3216))) - Y2(I - NumericBlobReader.ReadInt32(3220), NumericBlobReader.ReadInt32(3224)) * Y2(I - NumericBlobReader.ReadInt32(3228), NumericBlobReader.ReadInt32(3232))
            Y2(I, NumericBlobReader.ReadInt32(3236)) = Y2(I, NumericBlobReader.ReadInt32(3240)) / Y2(I, NumericBlobReader.ReadInt32(3244))
            Y2(I, NumericBlobReader.ReadInt32(3248)) = (Y2(I, NumericBlobReader.ReadInt32(3252)) - Y2(I - NumericBlobReader.ReadInt32(3256), NumericBlobReader.ReadInt32(3260)) * Y2(I - NumericBlobReader.ReadInt32(3264), NumericBlobReader.ReadInt32(3268))) / Y2(I, NumericBlobReader.ReadInt32(3272))
        Next

        Y2(I, NumericBlobReader.ReadInt32(3280)) = NumericBlobReader.ReadDouble(3284)
        Y2(I, NumericBlobReader.ReadInt32(3292)) = NumericBlobReader.ReadDouble(3296)
        Y2(I, NumericBlobReader.ReadInt32(3304)) = NumericBlobReader.ReadDouble(3308)

        ' Back-substitution runs from the top row down, since each row needs the row above it
        ' already solved.
        For I = NumInp - NumericBlobReader.ReadInt32(3316) To NumericBlobReader.ReadInt32(3416) Step NumericBlobReader.ReadInt32(3412)
            Y2(I, NumericBlobReader.ReadInt32(3320)) = Y2(I, NumericBlobReader.ReadInt32(3324)) - Y2(I, NumericBlobReader.ReadInt32(3328)) * Y2(I + NumericBlobReader.ReadInt32(3332), NumericBlobReader.ReadInt32(3336))
            ' Slope coefficient for interval I, taken from the secant slope minus a width-weighted
            ' combination of the two end curvature terms.
            Y2(I, NumericBlobReader.ReadInt32(3340)) = (YVal(I + NumericBlobReader.ReadInt32(3344)) - YVal(I)) / Y2(I, NumericBlobReader.ReadInt32(3348)) - Y2(I, NumericBlobReader.ReadInt32(3352)) * (Y2(I + NumericBlobReader.ReadInt32(3356), NumericBlobReader.ReadInt32(3360)) + NumericBlobReader.ReadDouble(3364) * Y2(I, NumericBlobReader.ReadInt32(3372))) / NumericBlobReader.ReadDouble(3376)
            ' Cubic coefficient from the change in curvature across the interval, divided by a
            ' multiple of its width.
            Y2(I, NumericBlobReader.ReadInt32(3384)) = (Y2(I + NumericBlobReader.ReadInt32(3388), NumericBlobReader.ReadInt32(3392)) - Y2(I, NumericBlobReader.ReadInt32(3396))) / (NumericBlobReader.ReadDouble(3400) * Y2(I, NumericBlobReader.ReadInt32(3408)))
        Next

        I = NumInp - NumericBlobReader.ReadInt32(3420)
        XT = (XVal(I) - XVal(I - NumericBlobReader.ReadInt32(3424)))
        K = NumericBlobReader.ReadInt32(3428)
        ' K is not reset between output points, so ascending X0 values let the scan resume near
        ' the previous interval.
        For I = NumericBlobReader.ReadInt32(3436) To NumOut - NumericBlobReader.ReadInt32(3432) Step NumericBlobReader.ReadInt32(3788)
            XT = X0(I)
            ' The two flags test whether XT lies between the first and last bounding knots; only
            ' that case uses the cubic, and everything else is extrapolated.
            If (If(Not (XT >= XVal(NumericBlobReader.ReadInt32(3440))), 1, 0) = NumericBlobReader.ReadInt32(3444)) And (If(Not (XT <= XVal(NumInp - NumericBlobReader.ReadInt32(3448))), 1, 0) = NumericBlobReader.ReadInt32(3452)) Then
                ' INSIDE THE DOMAIN OF DEFINITION:  
                If XT > XVal(K) Then
                    ' A point beyond the current knot restarts the scan from a fixed index instead
                    ' of continuing from K.
                    K = NumericBlobReader.ReadInt32(3456)
                End If
                GoTo 500
400:
                If XT < XVal(K) Then GoTo 502
                K = K + NumericBlobReader.ReadInt32(3460)
500:
                ' Linear scan: K advances until a knot exceeds XT or the last index is reached,
                ' then K is stepped back to the left knot of the interval.
                If K < NumInp - NumericBlobReader.ReadInt32(3464) Then GoTo 400
502:
                K = K - NumericBlobReader.ReadInt32(3468)

                XT = XT - XVal(K)
                ' Cubic in the offset from the left knot, with the knot's Y value as constant
                ' term; the next two lines evaluate expressions built from the same coefficients.
                U(I, NumericBlobReader.ReadInt32(3472)) = XT ^ NumericBlobReader.ReadDouble(3476) * Y2(K, NumericBlobReader.ReadInt32(3484)) + XT ^ NumericBlobReader.ReadDouble(3488) * Y2(K, NumericBlobReader.ReadInt32(3496)) + XT * Y2(K, NumericBlobReader.ReadInt32(3500)) + YVal(K)
                U(I, NumericBlobReader.ReadInt32(3504)) = NumericBlobReader.ReadDouble(3508) * XT ^ NumericBlobReader.ReadDouble(3516) * Y2(K, NumericBlobReader.ReadInt32(3524)) + NumericBlobReader.ReadDouble(3528) * XT * Y2(K, NumericBlobReader.ReadInt32(3536)) + Y2(K, NumericBlobReader.ReadInt32(3540))
                U(I, NumericBlobReader.ReadInt32(3544)) = NumericBlobReader.ReadDouble(3548) * XT * Y2(K, NumericBlobReader.ReadInt32(3556)) + NumericBlobReader.ReadDouble(3560) * Y2(K, NumericBlobReader.ReadInt32(3568))
                ' The threshold guard avoids the division when the magnitude is tiny and stores a
                ' fixed constant instead.
                If Math.Abs(U(I, NumericBlobReader.ReadInt32(3572))) > NumericBlobReader.ReadDouble(3576) Then
                    U(I, NumericBlobReader.ReadInt32(3584)) = (NumericBlobReader.ReadDouble(3588) + U(I, NumericBlobReader.ReadInt32(3596)) ^ NumericBlobReader.ReadDouble(3600)) ^ NumericBlobReader.ReadDouble(3608) / U(I, NumericBlobReader.ReadInt32(3616))
                Else
                    U(I, NumericBlobReader.ReadInt32(3620)) = NumericBlobReader.ReadDouble(3624)
                End If
                ' The first output point has no predecessor, so its extra columns get constants.
                If I > NumericBlobReader.ReadInt32(3632) Then

                    ' H combines the step between consecutive X0 points with the change in the
                    ' evaluated column.
                    H = ((X0(I) - X0(I - NumericBlobReader.ReadInt32(3636))) ^ NumericBlobReader.ReadDouble(3640) + (U(I, NumericBlobReader.ReadInt32(3648)) - U(I - NumericBlobReader.ReadInt32(3652), NumericBlobReader.ReadInt32(3656))) ^ NumericBlobReader.ReadDouble(3660)) ^ NumericBlobReader.ReadDouble(3668)

                    B = InstanceHolder38.Invoke(U(I, NumericBlobReader.ReadInt32(3676))) - InstanceHolder38.Invoke(U(I - NumericBlobReader.ReadInt32(3680), NumericBlobReader.ReadInt32(3684)))
                    If (B <> NumericBlobReader.ReadDouble(3688)) Then
                        ' Evaluated only when B differs from the guard constant, which keeps its
                        ' divisor path away from that case.
                        SIGMA = H / NumericBlobReader.ReadDouble(3696) / SingletonHolder059.Invoke(B / NumericBlobReader.ReadDouble(3704))
                    End If
                    U(I, NumericBlobReader.ReadInt32(3712)) = B * SIGMA
                    U(I, NumericBlobReader.ReadInt32(3716)) = H
                Else
                    U(I, NumericBlobReader.ReadInt32(3720)) = NumericBlobReader.ReadDouble(3724)
                    U(I, NumericBlobReader.ReadInt32(3732)) = NumericBlobReader.ReadDouble(3736)
                End If
            Else
                '  OUTSIDE THE DOMAIN OF DEFINITION:  
                '  LINEAR EXTRAPOLATION:  
                If XT < XVal(NumericBlobReader.ReadInt32(3744)) Then
                    ' Extrapolation is anchored at the nearer end knot and uses that knot's slope
                    ' coefficient, so the result continues linearly with no curvature.
                    K = NumericBlobReader.ReadInt32(3748)
                Else
                    K = NumInp - NumericBlobReader.ReadInt32(3752)
                End If
                XT = XT - XVal(K)
                U(I, NumericBlobReader.ReadInt32(3756)) = XT * Y2(K, NumericBlobReader.ReadInt32(3760)) + YVal(K)
                U(I, NumericBlobReader.ReadInt32(3764)) = Y2(K, NumericBlobReader.ReadInt32(3768))
                U(I, NumericBlobReader.ReadInt32(3772)) = NumericBlobReader.ReadDouble(3776)
            End If
            ' Only this column of U reaches the caller; the other columns are internal.
            Y0(I) = U(I, NumericBlobReader.ReadInt32(3784))
        Next

        ' Assigning to the function name sets the return value.
        CSplineAFunc = Y0

    End Function

    Public Shared Function createX0data(ByVal Xmin As Double, ByVal Xmax As Double, ByVal spacing As Double, ByRef NX0 As Integer) As Double()
        Dim X0() As Double
        Dim i As Integer
        Dim pointCount As Integer = NumericBlobReader.ReadInt32(3792)
        Dim tmp As Double = Xmin
        ' Counts grid steps from Xmin up to Xmax inclusive; spacing must be positive for the loop
        ' to end. With Xmin 0, Xmax 1 and spacing 0.5 the loop runs three times.
        Do While tmp <= Xmax
            pointCount = pointCount + NumericBlobReader.ReadInt32(3796)
            tmp = tmp + spacing
        Loop
        ' NX0 is returned ByRef so the caller has the grid length without measuring the array.
        NX0 = pointCount + NumericBlobReader.ReadInt32(3800)

        ReDim X0(NX0 - NumericBlobReader.ReadInt32(3804) + NumericBlobReader.ReadInt32(3808) - 1)
        tmp = Xmin
        ' Refills the grid by repeated addition, so rounding accumulates in the same way as in the
        ' counting loop.
        For i = NumericBlobReader.ReadInt32(3816) To NX0 - NumericBlobReader.ReadInt32(3812) Step NumericBlobReader.ReadInt32(3820)
            X0(i) = tmp
            tmp = tmp + spacing
        Next

        Return X0
    End Function

End Class
