' Shared helpers for the forms: turning dates and numbers into display text, undoing doubled
' single quotes, title-casing words, labelling the April-to-March financial year, and working with
' WinForms controls. TB_CenterFormInMDI takes its usable area from GetMDIScaleWidth and
' GetMDIScaleHeight, and TitleCase1 builds its output through MakeInitCapital. SetMouseIcon and
' LockOperation look at the same controls: those at the top level of a form and the direct
' children of each GroupBox or Panel.
Option Strict Off
Option Explicit On

Public Class clsGeneralFunction

    ''' <summary>
    ''' Pixel margin taken off the usable width and height in GetMDIScaleWidth and
    ''' GetMDIScaleHeight.
    ''' </summary>
    Private Const mciFudge As Integer = 4

    Declare Function SendMessageStr Lib "user32" Alias "SendMessageA" (ByVal hwnd As Long, ByVal wMsg As Long, ByVal wParam As Long, ByVal lParam As String) As Long
    Public Const CB_FINDSTRING As Long = &H14C
    Public Const CB_SHOWDROPDOWN As Long = &H14F

    ''' <summary>
    ''' Gives a two-digit day, the month name abbreviated for the current culture and a four-digit
    ''' year, joined by hyphens.
    ''' </summary>
    Public Function FormatGridDate(ByVal dtmDate As Date) As String
        FormatGridDate = dtmDate.ToString("dd-MMM-yyyy")
    End Function

    ''' <summary>
    ''' Reverses the quote doubling done by TitleCase: the text is trimmed and each pair of single
    ''' quotes becomes one, so "  it''s " becomes "it's". Blank input or Nothing gives a single
    ''' space, not an empty string.
    ''' </summary>
    Public Function ReplaceGridDisplayStr(ByVal str As String) As String
        Dim strSum As String
        If Trim(str) = "" Or str = Nothing Then
            ReplaceGridDisplayStr = " "
            Exit Function
        End If
        strSum = Replace(Trim(str), "''", "'")
        ReplaceGridDisplayStr = strSum
    End Function

    ''' <summary>
    ''' Blank text gives Nothing, and so does Nothing, because VB Trim turns it into an empty
    ''' string. Any other text is parsed by Convert.ToDateTime under the current culture, which
    ''' throws FormatException if the text is not a date.
    ''' </summary>
    Public Function FormatGridNullableDate(ByVal strdate As String) As String
        If Trim(strdate) = "" Then
            FormatGridNullableDate = Nothing
        Else
            FormatGridNullableDate = Convert.ToDateTime(strdate).ToString("dd-MMM-yyyy")
        End If
    End Function

    ''' <summary>
    ''' Two decimals with no leading zero, no parentheses and no grouping: "1234.5" gives "1234.50"
    ''' and "0.5" gives ".50".
    ''' </summary>
    Public Function GridTranslateNumber(ByVal strValue As String) As String
        GridTranslateNumber = FormatNumber(strValue, 2, TriState.False, TriState.False, TriState.False)
    End Function

    ''' <summary>
    ''' Upper-cases the first character and each character after a space or line feed, and
    ''' lower-cases the rest, so "hello WORLD" becomes "Hello World". Quotes are doubled first, so
    ''' "it's" comes back as "It''s".
    ''' </summary>
    Public Function TitleCase(ByVal InString As String) As String
        'make each word Initcap
        Dim iPosition As Short
        Dim sResult As String
        Dim bToUpper As Boolean

        If InString = "" Then InString = " "

        'encode string
        InString = Replace(InString, "'", "''")

        bToUpper = True
        sResult = ""
        For iPosition = 1 To Len(InString)
            If bToUpper Then
                sResult = sResult & UCase(Mid(InString, iPosition, 1))
                ' The flag stays set only when the character just written is a space or line feed,
                ' so a run of separators still capitalises the next letter.
                bToUpper = (Mid(InString, iPosition, 1) = " " Or Mid(InString, iPosition, 1) = vbLf)
            Else
                sResult = sResult & LCase(Mid(InString, iPosition, 1))

                If Mid(InString, iPosition, 1) = " " Then
                    bToUpper = True
                End If
                If Mid(InString, iPosition, 1) = vbLf Then
                    bToUpper = True
                End If
            End If
        Next iPosition

        TitleCase = sResult
    End Function

    ''' <summary>
    ''' Upper-cases only the first character, leaves the rest as it is and adds a space, so "mY"
    ''' gives "MY ". The input needs at least one character.
    ''' </summary>
    Public Function MakeInitCapital(ByVal strToMakeInitCapital As String) As String
        Dim strFChar As String
        Dim strSChar As String
        Dim strResult As String
        strFChar = UCase(Left(strToMakeInitCapital, 1))
        strSChar = Mid(strToMakeInitCapital, 2, Len(strToMakeInitCapital) - 1)
        strResult = strFChar & strSChar & " "
        MakeInitCapital = strResult
    End Function

    ''' <summary>
    ''' Splits on spaces and skips blank pieces, so repeated spaces collapse. Each word goes through
    ''' MakeInitCapital, and the final Trim drops the last added space: "  sales  order" becomes
    ''' "Sales Order". Unlike TitleCase, the rest of each word keeps its case.
    ''' </summary>
    Public Function TitleCase1(ByVal strToConvertTitleCase As String) As String
        Dim strArr() As String
        Dim strCompleteTitleCase, strBuf As String

        strCompleteTitleCase = ""

        strArr = Split(strToConvertTitleCase, " ")
        For Each strBuf In strArr
            If Trim(strBuf) <> "" Then
                strCompleteTitleCase = strCompleteTitleCase & MakeInitCapital(strBuf)
            End If
        Next strBuf
        TitleCase1 = Trim(strCompleteTitleCase)
    End Function

    ''' <summary>
    ''' Reads the system clock and builds a two-part label for a financial year that runs April to
    ''' March.
    ''' </summary>
    Public Function GetFinancialYear() As String
        Dim intCurrMonth, intCurrYear As Short
        Dim FinancialYear As String

        'Taking the system current date month and make it short value
        intCurrMonth = CShort(Month(Now))


        'Taking the system date year is short year format
        intCurrYear = CShort(Right(CStr(Year(Now)), 2))

        ' If the current year ends in 25, a February date gives "24-25" and an April date gives
        ' "25-26".
        If intCurrMonth < 4 Then
            FinancialYear = Right(CStr(Year(DateAdd("YYYY", -1, Now))), 2) & "-" & intCurrYear
        Else
            FinancialYear = intCurrYear & "-" & Right(CStr(Year(DateAdd("YYYY", 1, Now))), 2)
        End If
        GetFinancialYear = FinancialYear
    End Function

    ''' <summary>
    ''' Same behaviour as ReplaceGridDisplayStr.
    ''' </summary>
    Public Function ReplaceDisplayStr(ByVal str As String) As String
        Dim strSum As String
        If Trim(str) = "" Or str = Nothing Then
            ReplaceDisplayStr = " "
            Exit Function
        End If
        strSum = Replace(Trim(str), "''", "'")
        ReplaceDisplayStr = strSum
    End Function

    Public Function FormatDate(ByVal dtmDate As Date, Optional ByVal FormatStr As String = "dd-MMM-yyyy") As String
        FormatDate = dtmDate.ToString(FormatStr)
    End Function

    ''' <summary>
    ''' Same behaviour as FormatGridNullableDate.
    ''' </summary>
    Public Function FormatNullableDate(ByVal strdate As String) As String
        If Trim(strdate) = "" Then
            FormatNullableDate = Nothing
        Else
            FormatNullableDate = Convert.ToDateTime(strdate).ToString("dd-MMM-yyyy")
        End If
    End Function

    Public Function title() As String
        title = ":: EvteVia Corporation ERP System ::"
    End Function

    ''' <summary>
    ''' Puts numeric text through Double, so "12.50" gives "12.5". Nothing and an empty string both
    ''' give "0", and text that CDbl cannot parse raises InvalidCastException.
    ''' </summary>
    Public Function TranslateNumber(ByVal strValue As String) As String
        If Not IsNothing(strValue) Then
            If Len(strValue) > 0 Then
                TranslateNumber = CStr(CDbl(strValue))
            Else
                TranslateNumber = "0"
            End If
        Else
            TranslateNumber = "0"
        End If
    End Function

    Public Function POMailMessage() As String
        Dim strMessage As String
        strMessage = " Dear Sir,"
        strMessage = strMessage & vbCrLf & " Please Find attched Copy of Purchase Order"
        POMailMessage = strMessage
    End Function

    ''' <summary>
    ''' Centres a child form in the parent's usable area, but only while the child's state is
    ''' Normal. With an 800 by 600 area and a 300 by 200 form, left becomes 250 and top 200. A form
    ''' larger than the area on either axis is shrunk to fit and placed at 0 on that axis.
    ''' </summary>
    Public Sub TB_CenterFormInMDI(ByVal mdi As Form, ByVal frm As Form)
        Dim iMDIHt, iMDIWd, iClientHt As Integer
        Dim iTop, iLeft As Integer

        With frm
            If .WindowState = System.Windows.Forms.FormWindowState.Normal Then
                iMDIWd = GetMDIScaleWidth(mdi)
                iMDIHt = GetMDIScaleHeight(mdi)

                ' If the usable area is zero or negative, the child is left as it is.
                If iMDIWd > 0 And iMDIHt > 0 Then
                    iLeft = (iMDIWd - .Width) \ 2
                    iTop = (iMDIHt - .Height) \ 2
                    If iLeft < 0 Then iLeft = 0
                    If iTop < 0 Then iTop = 0
                    iClientHt = iMDIHt

                    If .Width > iMDIWd Then
                        .Width = iMDIWd
                        iLeft = 0
                    End If

                    If .Height > iClientHt Then
                        .Height = iClientHt
                        iTop = 0
                    End If
                    .SetBounds(iLeft, iTop, .Width, .Height)
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Starts from the parent's client height, takes off each control it contains that is docked
    ''' Top or Bottom, then takes off mciFudge. A client height of 600 with bars of 25 and 22 gives
    ''' 600-25-22-4 = 549.
    ''' </summary>
    Public Function GetMDIScaleHeight(ByVal mdi As Form) As Integer
        Dim ctlObj As System.Windows.Forms.Control
        Dim iRtnVal As Integer
        iRtnVal = mdi.ClientSize.Height

        For Each ctlObj In mdi.Controls
            With ctlObj
                If .GetContainerControl Is mdi Then
                    If .Dock = System.Windows.Forms.DockStyle.Top Or .Dock = System.Windows.Forms.DockStyle.Bottom Then
                        iRtnVal = iRtnVal - .Size.Height
                    End If
                End If
            End With
        Next ctlObj

        GetMDIScaleHeight = iRtnVal - mciFudge
    End Function

    ''' <summary>
    ''' Works like GetMDIScaleHeight, but takes off the widths of controls docked Left or Right.
    ''' </summary>
    Public Function GetMDIScaleWidth(ByVal mdi As Form) As Integer
        Dim ctlObj As System.Windows.Forms.Control
        Dim iRtnVal As Integer
        iRtnVal = mdi.ClientSize.Width

        For Each ctlObj In mdi.Controls
            With ctlObj
                If .GetContainerControl Is mdi Then
                    If .Dock = System.Windows.Forms.DockStyle.Left Or .Dock = System.Windows.Forms.DockStyle.Right Then
                        iRtnVal = iRtnVal - .Size.Width
                    End If
                End If
            End With
        Next ctlObj

        GetMDIScaleWidth = iRtnVal - mciFudge
    End Function

    ''' <summary>
    ''' When ComboKeyEvent is True, selects the first item that begins with the typed text, ignoring
    ''' case. It then highlights the completed tail: typing "ab" over the item "Abcd" shows "Abcd"
    ''' with "cd" selected. If nothing matches, the box is unchanged.
    ''' </summary>
    Public Sub ComboKeyDown(ByVal cmbobj As System.Windows.Forms.ComboBox, ByVal ComboKeyEvent As Boolean)
        Dim SearchIndex As Integer
        Dim SearchString As String

        If ComboKeyEvent = True Then
            SearchString = cmbobj.Text
            SearchIndex = cmbobj.FindString(SearchString)
            If SearchIndex >= 0 Then
                ComboKeyEvent = False
                cmbobj.SelectedIndex = SearchIndex
                ComboKeyEvent = True
                cmbobj.Select(SearchString.Length, cmbobj.Text.Length)
            Else
                Exit Sub
            End If
        Else
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Sets the hand cursor on text boxes, combo boxes, date pickers, check boxes, buttons and tab
    ''' controls that sit at the form's top level or directly in a GroupBox or Panel. ToolStrips get
    ''' it only at the top level.
    ''' </summary>
    Public Sub SetMouseIcon(ByVal frmActiveform As Form)

        Dim objItem, ctrItem As Object
        For Each objItem In frmActiveform.Controls
            For ctrIndex As Integer = 0 To frmActiveform.Controls.Count - 1
                ctrItem = frmActiveform.Controls(ctrIndex)
                If TypeOf (ctrItem) Is System.Windows.Forms.GroupBox Or TypeOf (ctrItem) Is System.Windows.Forms.Panel Then
                    For ChildIndex As Integer = 0 To frmActiveform.Controls(ctrIndex).Controls.Count - 1
                        Dim ctrChildItem As Object
                        ctrChildItem = frmActiveform.Controls(ctrIndex).Controls(ChildIndex)
                        If (TypeOf (ctrChildItem) Is System.Windows.Forms.TextBox _
                                    Or TypeOf (ctrChildItem) Is System.Windows.Forms.ComboBox _
                                    Or TypeOf (ctrChildItem) Is System.Windows.Forms.DateTimePicker _
                                    Or TypeOf (ctrChildItem) Is System.Windows.Forms.CheckBox _
                                    Or TypeOf (ctrChildItem) Is System.Windows.Forms.Button _
                                    Or TypeOf (ctrChildItem) Is System.Windows.Forms.TabControl) Then

                            frmActiveform.Controls(ctrIndex).Controls(ChildIndex).Cursor = System.Windows.Forms.Cursors.Hand
                        End If
                    Next ChildIndex
                Else
                    If TypeOf (ctrItem) Is System.Windows.Forms.TextBox _
                        Or TypeOf (ctrItem) Is System.Windows.Forms.ComboBox _
                        Or TypeOf (ctrItem) Is System.Windows.Forms.DateTimePicker _
                        Or TypeOf (ctrItem) Is System.Windows.Forms.CheckBox _
                        Or TypeOf (ctrItem) Is System.Windows.Forms.Button _
                        Or TypeOf (ctrItem) Is System.Windows.Forms.TabControl _
                        Or TypeOf (ctrItem) Is System.Windows.Forms.ToolStrip _
                        Or TypeOf (ctrItem) Is System.Windows.Forms.ToolStripMenuItem Then
                        frmActiveform.Controls(ctrIndex).Cursor = System.Windows.Forms.Cursors.Hand
                    End If

                End If

            Next ctrIndex
        Next
    End Sub

    ''' <summary>
    ''' Sets Enabled to blnCmdLock on the same kinds of control and the same two levels as
    ''' SetMouseIcon, so True enables them and False disables them. Tab controls and ToolStrips are
    ''' not touched.
    ''' </summary>
    Public Function LockOperation(ByVal frmActiveform As Form, ByVal blnCmdLock As Boolean) As Integer
        Dim objItem, ctrItem As Object
        For Each objItem In frmActiveform.Controls
            For ctrIndex As Integer = 0 To frmActiveform.Controls.Count - 1
                ctrItem = frmActiveform.Controls(ctrIndex)
                If TypeOf (ctrItem) Is System.Windows.Forms.GroupBox Or TypeOf (ctrItem) Is System.Windows.Forms.Panel Then
                    For ChildIndex As Integer = 0 To frmActiveform.Controls(ctrIndex).Controls.Count - 1
                        Dim ctrChildItem As Object
                        ctrChildItem = frmActiveform.Controls(ctrIndex).Controls(ChildIndex)
                        If (TypeOf (ctrChildItem) Is System.Windows.Forms.TextBox _
                            Or TypeOf (ctrChildItem) Is System.Windows.Forms.ComboBox _
                            Or TypeOf (ctrChildItem) Is System.Windows.Forms.DateTimePicker _
                            Or TypeOf (ctrChildItem) Is System.Windows.Forms.CheckBox _
                            Or TypeOf (ctrChildItem) Is System.Windows.Forms.Button) Then

                            frmActiveform.Controls(ctrIndex).Controls(ChildIndex).Enabled = blnCmdLock

                        End If
                    Next ChildIndex
                Else
                    If TypeOf (ctrItem) Is System.Windows.Forms.TextBox _
                        Or TypeOf (ctrItem) Is System.Windows.Forms.ComboBox _
                        Or TypeOf (ctrItem) Is System.Windows.Forms.DateTimePicker _
                        Or TypeOf (ctrItem) Is System.Windows.Forms.CheckBox _
                        Or TypeOf (ctrItem) Is System.Windows.Forms.Button _
                        Or TypeOf (ctrItem) Is System.Windows.Forms.ToolStripMenuItem Then
                        frmActiveform.Controls(ctrIndex).Enabled = blnCmdLock


                    End If
                End If
            Next ctrIndex
        Next
    End Function

End Class
