Imports System.Globalization

Public Module Utilities
    ''' <summary>
    ''' These bounds lie a little inside Single.MinValue and Single.MaxValue, so a test against
    ''' Single.MaxValue does not match MAX_SINGLE.
    ''' </summary>
    Public Const MIN_SINGLE As Single = -3.402823E+38
    Public Const MAX_SINGLE As Single = 3.402823E+38


    ''' <summary>
    ''' Creates a unique ID, according to dotnet programming guidelines
    ''' </summary>
    Public Function CreateUniqueID() As String
        ' The result is the GUID, a space and the current local date and time as text, so it is
        ' longer than a GUID and does not parse as one.
        Return Guid.NewGuid.ToString() + " " + Now


    End Function

    ''' <summary>
    ''' Converts a String Value to a (predefined) Value
    ''' </summary>
    ''' <param name="str1">String</param>
    ''' <param name="pDataType">Datatype of Returnvalue</param>
    ''' <returns>Object</returns>
    '''<remarks>
    ''' pDataType from Numeric Type
    '''returns the appropriate value in the appropriate numerictype
    '''or its min/max value
    ''' pDataType from Else:     converts to a Single
    ''' </remarks>
    Public Function vb_val(ByVal str1 As String, Optional ByRef pDataType As VariantType = VariantType.Single) As Object
        ' Any failure below, such as an overflowing cast, jumps to notValid, which returns a bound
        ' of the type instead of raising.
        On Error GoTo notValid
        Dim DataType As VariantType
        Dim bIsNegative As Boolean

        Dim i As Short = 0
        Dim lng As Integer = 0
        Dim s As Single = 0.0
        Dim dbl As Double = 0.0
        Dim byt As Byte = 0

        Select Case pDataType
            Case VariantType.Short
                DataType = VariantType.Short
                ' With True, SafeCSng gives Single.MaxValue for unreadable text and 0 for empty
                ' text, so "" returns 0 while "abc" goes to notValid.
                Dim tmps As Single = SafeCSng(str1, True)
                ' The cast rounds half to even, so 2.5 gives 2 and 3.5 gives 4; a value outside
                ' -32768 to 32767 overflows into notValid.
                If tmps = Single.MaxValue Then GoTo notValid
                ' actually, CEILING is right here, but that may result 32774, but
                ' only a short up to 32767 is possible
                i = CType(tmps, Short)
                vb_val = CType(i, Short)
            Case VariantType.Integer
                DataType = VariantType.Integer
                ' Integer input passes through Double, which holds every Integer exactly.
                Dim tmpd As Double = SafeCDbl(str1, True)
                If tmpd = Double.MaxValue Then GoTo notValid
                ' actually, CEILING is right here, but that may result 2147483650, but
                ' only a long up to 2147483647 is possible
                lng = CType(tmpd, Integer)
                vb_val = CType(lng, Integer)
            Case VariantType.Single
                DataType = VariantType.Single
                Dim tmps As Single = SafeCSng(str1, True)
                If tmps = Single.MaxValue Then GoTo notValid
                s = CType(tmps, Single)
                vb_val = CType(s, Single)
            Case VariantType.Double
                DataType = VariantType.Double
                Dim tmpd As Double = SafeCDbl(str1, True)
                If tmpd = Double.MaxValue Then GoTo notValid
                dbl = tmpd
                vb_val = CType(dbl, Double)
            Case VariantType.Byte
                DataType = VariantType.Byte
                Dim tmps As Single = SafeCSng(str1, True)
                If tmps = Single.MaxValue Then GoTo notValid
                ' A negative number overflows the Byte cast, so "-3" ends in notValid and returns
                ' 0.
                byt = CType(tmps, Byte)
                vb_val = CType(byt, Byte)
            ' These types have no conversion of their own; like Case Else they return a Single and
            ' are clamped to Single bounds.
            Case VariantType.Currency, VariantType.String, VariantType.Object, VariantType.Error, VariantType.Boolean, VariantType.Variant, VariantType.DataObject, VariantType.Decimal, CType(15, VariantType), CType(16, VariantType)
                DataType = VariantType.Single
                Dim tmps As Single = SafeCSng(str1, True)
                If tmps = Single.MaxValue Then GoTo notValid
                s = CType(tmps, Single)
                vb_val = CType(s, Single)
            Case Else
                ' Defaultcase:
                DataType = VariantType.Single
                Dim tmps As Single = SafeCSng(str1, True)
                If tmps = Single.MaxValue Then GoTo notValid
                s = CType(tmps, Single)
                vb_val = CType(s, Single)
        End Select

        On Error GoTo 0
        Exit Function

notValid:
        Dim strValue As String = ""
        strValue = Trim(str1)
        If (Len(strValue) > 0) Then
            ' The bound depends only on a leading minus after trimming: for Short, "99999" and
            ' "abc" give 32767, while "-99999" and "-abc" give -32768.
            bIsNegative = (Left(strValue, 1) = "-")
        Else
            bIsNegative = False
        End If

        Select Case DataType
            Case VariantType.Short
                If bIsNegative Then
                    Return (CShort(-32768))
                Else
                    Return (CShort(32767))
                End If

            Case VariantType.Integer
                If bIsNegative Then
                    Return (Integer.MinValue)
                Else
                    Return (Integer.MaxValue)
                End If

            Case VariantType.Single
                If bIsNegative Then
                    Return (Single.MinValue)
                Else
                    Return (Single.MaxValue)
                End If

            Case VariantType.Double
                If bIsNegative Then
                    Return (Double.MinValue)
                Else
                    Return (Double.MaxValue)
                End If

            Case VariantType.Byte
                If bIsNegative Then
                    Return (CByte(0))
                Else
                    Return (CByte(255))
                End If


            Case Else
                ' defaultcase:   DataType from weird types
                Return (vb_val)

        End Select
    End Function

    ''' <summary>
    ''' Safe convert a string to single/float value; bReturnHigh indicates
    ''' whether invalid strings should be returned as zero or maxsingle
    ''' </summary>
    ''' <param name="sValue"></param>
    ''' <param name="bReturnHigh"></param>
    Public Function SafeCSng(ByVal sValue As String, Optional ByVal bReturnHigh As Boolean = False) As Single
        Dim newString As String = CorrectDecimalSepInString(Trim(sValue))
        Dim tempValue As Single = Single.MinValue
        ' The text counts as a number only if both IsNumeric and TryParse accept it; TryParse
        ' reads it in the current culture.
        Dim isNum As Boolean = Single.TryParse(newString, tempValue)
        Dim returnValue As Single = Single.MinValue

        ' Empty text gives 0 even when bReturnHigh is set.
        If newString = "" Then
            ' empty string
            returnValue = 0.0
        ElseIf (IsNumeric(newString) And isNum) Then
            returnValue = tempValue
        Else
            If (bReturnHigh) Then
                returnValue = Single.MaxValue
            Else
                returnValue = 0.0
            End If
        End If
        Return (returnValue)
    End Function

    ''' <summary>
    ''' Safe convert a string to double value; bReturnHigh indicates
    ''' whether invalid strings should be returned as zero or maxdouble
    ''' </summary>
    ''' <param name="sValue"></param>
    ''' <param name="bReturnHigh"></param>
    Public Function SafeCDbl(ByVal sValue As String, Optional ByVal bReturnHigh As Boolean = False) As Double
        ' replace the actual separator sign in case of international formating
        Dim newString As String = CorrectDecimalSepInString(Trim(sValue))
        Dim tempValue As Double = Double.MinValue
        Dim isNum As Boolean = Double.TryParse(newString, tempValue)
        Dim returnValue As Double = Double.MinValue

        If newString = "" Then
            ' empty string
            returnValue = 0.0
        ElseIf (IsNumeric(newString) And isNum) Then
            returnValue = tempValue
        Else
            If (bReturnHigh) Then
                returnValue = Double.MaxValue
            Else
                returnValue = 0.0
            End If
        End If
        Return (returnValue)
    End Function

    '''<summary>
    ''' Corrects the decimal separator in the string, 
    ''' when the separator sign is  wrong (comma and point are replaced)
    ''' </summary>
    ''' <param name="pString">the string with the number to convert</param>
    Private Function CorrectDecimalSepInString(ByVal pString As String) As String
        Dim lCultureInfo As CultureInfo = CultureInfo.CurrentCulture
        Dim vNumberDecimalSeparator As String = lCultureInfo.NumberFormat.NumberDecimalSeparator.Chars(0)
        ' Clone is called on pString, so it must not be Nothing; both callers pass Trim output,
        ' which is never Nothing.
        Dim tempString As String = Trim(pString.Clone)

        ' replace  the values
        tempString = Replace(tempString, ",", vNumberDecimalSeparator)
        ' Replace returns Nothing for empty input, so this resets it to "" and an empty entry
        ' stays an empty string.
        If (tempString Is Nothing) Then tempString = ""

        ' Every comma and point becomes the culture separator, so thousands marks are read as
        ' decimals: "1,234.5" ends as 1234.5, but "1,234" as 1.234.
        tempString = Replace(tempString, ".", vNumberDecimalSeparator)
        If (tempString Is Nothing) Then tempString = ""
        ' if there are more than one separatorchar --> remove all but the last one
        tempString = RemoveSurplusDecimalSeperators(tempString, vNumberDecimalSeparator)

        Return tempString
    End Function

    '''<summary>
    ''' removes the more than one decimal separators except the last one, returns
    ''' the value or the corrected string
    ''' </summary>
    ''' <param name="pNumString">the string to check</param>
    ''' <param name="pDecimalSep">the decimal seperator string</param>
    Private Function RemoveSurplusDecimalSeperators(ByVal pNumString As String, ByVal pDecimalSep As String) As String
        ' The input comes back unchanged when it has no separator or pDecimalSep is empty.
        RemoveSurplusDecimalSeperators = pNumString

        If Not (pDecimalSep Is Nothing) AndAlso Len(pDecimalSep) > 0 Then
            ' only the first char is necessary, all others are neglected
            Dim decSepChar As String = Left(pDecimalSep, 1)

            ' be stupid, because the string may look like "2.3.4.5"
            Dim lastdecSepPos As Integer = pNumString.LastIndexOf(decSepChar)

            If (lastdecSepPos <> -1) Then
                Dim buffer As Text.StringBuilder = New Text.StringBuilder
                Dim curChar As String

                For pos As Integer = 0 To pNumString.Length - 1
                    curChar = pNumString.Substring(pos, 1)

                    If curChar <> decSepChar Then
                        buffer.Append(curChar)
                    ElseIf curChar = decSepChar And pos = lastdecSepPos Then
                        buffer.Append(curChar)
                    End If
                Next

                RemoveSurplusDecimalSeperators = CStr(buffer.ToString)
                buffer = Nothing
            End If
        End If
    End Function

    ''' <summary>
    ''' safely divide two floats (Single)
    ''' Does an controlled division of Zaehler / Nenner that avoids the devision by zero
    ''' </summary>
    ''' <param name="zaehler">the numerator</param>
    ''' <param name="nenner">the denominator</param>
    ''' <returns>The result or FLT_MAX for divisions by zero errors</returns>
    Public Function Div(ByVal zaehler As Single, _
                        ByVal nenner As Single) As Single
        ' A zero divisor returns 0, not MAX_SINGLE, so 0/5 and 5/0 give the same result.
        If (nenner <> 0.0) Then
            Err.Clear()
            On Error Resume Next
            Div = zaehler / nenner
            If Err.Number <> 0 Then
                Div = MAX_SINGLE
            End If
            On Error GoTo 0
        Else
            Div = 0.0
        End If
    End Function
End Module
