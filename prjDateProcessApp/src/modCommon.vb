''' <summary>
''' Holds program-wide state and small helpers. Main opens the date-processing form as a modal
''' dialog, and the public fields keep their values for the whole run. asInteger and asDouble test
''' whether text parses as a number and return the value through a ByRef argument. searchIndex finds
''' a name's position in a string array.
''' </summary>
Module modCommon

    '=================================================================================
    ' variables
    '=================================================================================
    Public m_paramFormCancelIsPushed As Boolean
    Public m_nInput As Integer
    Public m_nOutput As Integer
    Public m_inputName() As String
    Public m_outputName() As String

    Public m_inputChangeable As Boolean
    Public m_outputChangeable As Boolean

    '=================================================================================
    ' functions and subroutines
    '=================================================================================

    Sub main()
        ' ShowDialog blocks, so main returns only after the form has been closed.
        Dim frmDP As New prjDateProcessApp.frmDateProc
        frmDP.ShowDialog()
    End Sub

    '===========================================================================
    '   与えられた文字列が整数であるか否かを判定する
    '
    '　　 引数： a          変換したい文字列
    '          ans        変換された整数
    '   戻り値： 変換可能な場合にはTrue、不可能な場合にはFalse
    '===========================================================================
    Public Function asInteger(ByVal a As String, ByRef ans As Integer) As Boolean
        Try
            ' CLng rounds fractions, so "2.5" would pass this line. The split below rejects it,
            ' but ans has already been set to the rounded value. Text outside the Integer range
            ' throws here and returns False.
            ans = CLng(a)
            Dim temp() As String
            temp = Split(a, ".")
            ' Any dot fails the test. For example, "12.0" splits into two parts, so the function
            ' returns False even though ans already holds 12.
            If UBound(temp) >= 1 Then
                asInteger = False
                Exit Function
            End If
        Catch ex As Exception
            ' On a parse failure, ans keeps whatever value it had before the call.
            asInteger = False
            Exit Function
        End Try
        asInteger = True
    End Function

    '===========================================================================
    '   与えられた文字列が実数であるか否かを判定する
    '
    '　　 引数： a          変換したい文字列
    '          ans        変換された実数
    '   戻り値： 変換可能な場合にはTrue、不可能な場合にはFalse
    '===========================================================================
    Public Function asDouble(ByVal a As String, ByRef ans As Double) As Boolean
        Try
            ans = CDbl(a)
        Catch ex As Exception
            ' As with asInteger, ans is left unchanged when CDbl throws.
            asDouble = False
            Exit Function
        End Try
        asDouble = True
    End Function

    '===========================================================================
    '   指定したname　stringがnameListに何番目の要素として入っているかを調べる
    '
    '===========================================================================
    Public Function searchIndex(ByRef nameList() As String, ByVal name As String) As Long
        Dim k As Long
        ' Scans linearly from the lower bound, and the first match wins when names repeat.
        For k = LBound(nameList) To UBound(nameList)
            If nameList(k) = name Then
                searchIndex = k
                Exit Function
            End If
        Next k
        ' -1 means the name is not in the list.
        searchIndex = -1
    End Function

End Module
