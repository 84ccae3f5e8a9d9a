Option Strict Off
Option Explicit On

Imports System.Resources

Module I18N

    'I18n "Internationalize" Module

    Private RM As ResourceManager

    Public Function InitializeI18N() As Boolean
        '----------------------------------------------------------------------------------------------
        'This function should be called by your host during its startup sequence.
        'Returns True on success and False on failure
        '----------------------------------------------------------------------------------------------
        On Error GoTo InitI18nErrorHandler

        ' Makes resource lookup follow the user's regional culture.
        System.Threading.Thread.CurrentThread.CurrentUICulture = System.Threading.Thread.CurrentThread.CurrentCulture
        ' Resources are read from the assembly that contains Connect.
        RM = New ResourceManager("CQMSPInt.Strings", GetType(Connect).Assembly)
        Return True

InitI18nErrorHandler:
        Return False
    End Function

#Region "I18n String Functions"

    Public Function ResString(ByVal strName As String) As String
        'Given a resource string name, this function will return
        'the string value for the current locale
        'Before this function is called - InitializeI18N must be called

        If Not (RM Is Nothing) Then
            ResString = RM.GetString(strName)
        Else
            ' Without InitializeI18N, callers get this fixed English text rather than Nothing.
            ResString = "Unable To Load Locale-Dependent Strings"
        End If
    End Function

    Public Function ResStringFormatted(ByVal strName As String, ByVal ParamArray inserts() As Object) As String
        'Given a resource string name, this function will return
        'the formatted string value for the current locale
        'Before this function is called - InitializeI18N must be called

        On Error Resume Next
        Dim rs As String
        rs = ResString(strName)
        ' An empty or missing resource returns Nothing and skips formatting.
        If (rs = "") Then Exit Function
        ' Count is the number of inserts passed. With no inserts the array is empty, UBound is -1,
        ' and count is 0, so no placeholder is filled.
        ResStringFormatted = FormatString(rs, inserts, UBound(inserts) + 1)
    End Function

    Public Function FormatString(ByVal fstr As String, ByVal inserts() As Object, ByVal count As Integer) As String
        '----------------------------------------------------------------------------------------------
        'Given a string with % characters embedded according to the following rules,
        'this function formats and returns that string
        'This function is called by ResStringFormatted after the string is retrieved from the resource
        'file

        'Rules:

        '   1) Any single percent not followed by a digit 1-9 is presered

        '   2) Any string of percents followed by a single digit delineates an insert point.
        '   3) The digit indicates which string in the incoming array "inserts" to use
        '   4) Literal percent characters can be created by using two percents together
        '   5) pairs of percent and exclamation characters delineate optional print fields.
        '       those without a corresponding insert argument are not printed
        '   6) The sequence %n (percent-n) is converted to a carriage return line feed sequence
        '----------------------------------------------------------------------------------------------

        Dim src As Long
        Dim pos As Long
        Dim tmp As String

        src = 1
        pos = InStr(src, fstr, "%", CompareMethod.Text)

        Do Until pos = 0

            tmp = tmp & Mid(fstr, src, pos - src)
            pos = pos + 1

            Select Case Mid(fstr, pos, 1)

                Case "0" To "9" '0 thru 9

                    Dim j As Integer
                    j = ConsumeInteger(fstr, pos)
                    ' Placeholders are 1-based. %0 or a number above count adds nothing. For
                    ' example, "Saved %1 of %2" with inserts {"3","5"} gives "Saved 3 of 5".
                    If 0 < j And j <= count Then
                        tmp = tmp & inserts(j - 1)
                    End If
                    ConsumeFormatSpec(fstr, pos)
                    src = pos

                Case "n", "N"
                    src = pos + 1
                    tmp = tmp & vbCrLf

                Case Else

                    ' Any other character after a percent is copied as itself, so %% gives a
                    ' single %.
                    src = pos + 1
                    tmp = tmp & Mid(fstr, pos, 1)

            End Select
            pos = InStr(src, fstr, "%", CompareMethod.Text)
        Loop

        ' Appends the text after the last percent.
        FormatString = tmp & Mid(fstr, src)

    End Function

    Private Function IsInteger(ByVal code As Integer) As Boolean
        ' 48 to 57 are the character codes for '0' to '9'.
        IsInteger = (48 <= code And code < 58)
    End Function

    Private Function ConsumeInteger(ByVal formatStr As String, ByRef pos As Long) As Long
        Dim code As Integer
        Dim val As Integer
        Dim digchar As String

        code = Asc(Mid(formatStr, pos, 1))
        val = 0

        Do
            ' Builds the value digit by digit. For example, "12" gives 1, then 12.
            val = val * 10 + (code - 48)
            pos = pos + 1
            digchar = Mid(formatStr, pos, 1)
            ' Stops at the end of the string when the digits run to the end.
            If digchar = "" Then Exit Do
            code = Asc(digchar)
        Loop While IsInteger(code)

        ConsumeInteger = val
    End Function

    Private Sub ConsumeFormatSpec(ByVal formatStr As String, ByRef pos As Long)
        'This sub is for consumption of screen position and location information
        'embedded in the resource string.

        Dim temp As String

        temp = Mid(formatStr, pos, 1)
        ' A field enclosed in ! characters is skipped. If there is no closing !, the scan stops at
        ' the end of the string.
        If temp = "!" Then
            Do
                pos = pos + 1
                temp = Mid(formatStr, pos, 1)
                If temp = "" Then Exit Sub
            Loop Until temp = "!"
            pos = pos + 1
        End If
    End Sub

#End Region

    Public Function InternationalizeForm(ByVal frm As System.Windows.Forms.Form)
        On Error Resume Next

        Dim FontID As String
        Dim Charset As String
        Dim ctrl As System.Windows.Forms.Control

        FontID = ResString("strFontID")
        FontID = Trim(FontID)
        Charset = ResString("strCharsetID")

        ' If there is no font resource, the form is left unchanged.
        If FontID = "" Then Exit Function
        If Charset = "" Then Charset = "1"

        For Each ctrl In frm.Controls

            Select Case UCase(TypeName(ctrl))

                Case "COMMANDBUTTON", "LABEL", "LISTBOX", "RICHTEXTBOX", "COMBOBOX", "FRAME", "CHECKBOX"
                    'Simple Case

            End Select
        Next ctrl

    End Function

End Module
