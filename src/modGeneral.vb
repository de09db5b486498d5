Module modGeneral
    Public Sub SetFormPosition(ByVal frmActiveform As Form)
        '//Form will use to set position of particular form
        frmActiveform.Top = 0 'set top position of form
        frmActiveform.Left = 0 'set left position of form
    End Sub

    Public Sub SetMouseIcon(ByVal frmActiveform As Form)
        '//form will set mouse icon according to that controls
        Dim intCounter As Integer 'declare counter
        Dim intCounter1 As Integer 'declare counter

        For Each ctrl As Object In frmActiveform.Controls 'take all controls from particular form
            For intCounter = 0 To frmActiveform.Controls.Count - 1 'it will loop form all controls on that form
                If TypeOf (frmActiveform.Controls(intCounter)) Is GroupBox Or TypeOf (frmActiveform.Controls(intCounter)) Is Panel Then 'check controls is groupbox or panel
                    For intCounter1 = 0 To frmActiveform.Controls(intCounter).Controls.Count - 1 'if control is groupbox then take it's inner control and loop it
                        If TypeOf (frmActiveform.Controls(intCounter).Controls(intCounter1)) Is TextBox Or TypeOf (frmActiveform.Controls(intCounter).Controls(intCounter1)) Is ComboBox Or TypeOf (frmActiveform.Controls(intCounter).Controls(intCounter1)) Is DateTimePicker Or TypeOf (frmActiveform.Controls(intCounter).Controls(intCounter1)) Is CheckBox Or TypeOf (frmActiveform.Controls(intCounter).Controls(intCounter1)) Is Button Or TypeOf (frmActiveform.Controls(intCounter).Controls(intCounter1)) Is TabControl Then 'check control is input control or not
                            frmActiveform.Controls(intCounter).Controls(intCounter1).Cursor = Cursors.Hand 'set hand cursor for mouse
                        End If
                    Next intCounter1
                Else
                    If TypeOf (frmActiveform.Controls(intCounter)) Is TextBox Or TypeOf (frmActiveform.Controls(intCounter)) Is ComboBox Or TypeOf (frmActiveform.Controls(intCounter)) Is DateTimePicker Or TypeOf (frmActiveform.Controls(intCounter)) Is CheckBox Or TypeOf (frmActiveform.Controls(intCounter)) Is Button Or TypeOf (frmActiveform.Controls(intCounter)) Is TabControl Or TypeOf (frmActiveform.Controls(intCounter)) Is ToolStrip Then 'check control is input control or not
                        frmActiveform.Controls(intCounter).Cursor = Cursors.Hand 'set hand cursor for mouse
                    End If
                End If
            Next intCounter
        Next
    End Sub

    Public Sub DisplayCombobox(ByVal cmbName As ComboBox, ByVal lngId As Long, ByVal varValue As Object)
        '//This procedure is used to display the value in Combo
        cmbName.Items.Clear()
        cmbName.Items.Add(New clsMyList(varValue, lngId)) 'add items in combo
        cmbName.SelectedIndex = 0 'Default selected index
    End Sub

    Public Sub SelectComboItem(ByVal cmbName As ComboBox, ByVal intPosition As Long)
        '//Use to select combobox displayed item
        Dim lngCounter As Long
        Dim cmbList As clsMyList
        For lngCounter = 0 To cmbName.Items.Count - 1 'loop for all items in combo
            cmbList = cmbName.Items(CInt(lngCounter)) 'items in list
            If cmbList.ItemData = intPosition Then 'check list item data = given int position
                cmbName.SelectedIndex = CInt(lngCounter) 'set index
                Exit Sub
            End If
        Next lngCounter
    End Sub

    Public Sub selectComboItemAccordingToText(ByVal cmbName As ComboBox, ByVal strValue As String)
        Dim lngCounter As Long
        Dim cmbList As clsMyList
        For lngCounter = 0 To cmbName.Items.Count - 1
            cmbList = cmbName.Items(CInt(lngCounter))
            If cmbList.ToString = strValue Then
                cmbName.SelectedIndex = CInt(lngCounter)
                Exit Sub
            End If
        Next lngCounter
    End Sub

    Public Function ReplaceStr(ByVal str As String) As String
        'This procedure is used to change the apostroops in string
        Return Replace(Trim(str), "'", "''''") 'replace apostroops
    End Function

    Public Function ReplaceStr1(ByVal str As String) As String
        'This procedure is used to change the apostroops in string
        Dim strReplace As String = Replace(Trim(str), "'", "''")
        strReplace = Trim(strReplace)

        Return strReplace 'replace apostroops
    End Function

    Public Function DisplayStr1(ByVal str As String) As String
        'This procedure is used to change the apostroops in string
        Return Replace(Trim(str), "''", "'") 'replace apostroops
    End Function

End Module
