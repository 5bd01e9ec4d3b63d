Module MdlAppInfo
    Private Const strRegistryKey = "HKEY_CURRENT_USER\Software\NorvaFen"
    Private Const strMachineRegistryKey = "HKEY_LOCAL_MACHINE\Software\NorvaFen"

    ''' <summary>
    ''' Both functions XOR every character with 120, so applying either one twice returns the input.
    ''' Example: "A" (65) becomes "9" (57), and "9" becomes "A" again.
    ''' </summary>
    Public Function TeksEncode(ByVal sTeks As String) As String
        ' With Resume Next, a character whose conversion raises an error is skipped and never
        ' appended, so the output can be shorter than the input.
        On Error Resume Next
        Dim iCount As Integer
        Dim sCyperTeks As String
        sCyperTeks = ""
        For iCount = 1 To Len(sTeks)
            sCyperTeks = sCyperTeks & Chr(Asc(Mid(sTeks, iCount, 1)) Xor 120)
        Next

        Return sCyperTeks
    End Function

    Public Function TeksDecode(ByVal sTeks As String) As String
        On Error Resume Next
        Dim iCount As Integer
        Dim sCyperTeks As String
        sCyperTeks = ""
        For iCount = 1 To Len(sTeks)
            sCyperTeks = sCyperTeks & Chr(Asc(Mid(sTeks, iCount, 1)) Xor 120)
        Next

        Return sCyperTeks
    End Function

    ''' <summary>
    ''' Reads HKLM only when bMachine is True. SetRegSetting always writes HKCU, so machine values
    ''' are read-only here.
    ''' </summary>
    Public Function GetRegSetting(ByVal sRegKeyName As String, Optional ByVal sRegDefaultVal As String = "", Optional ByVal bMachine As Boolean = False) As String

        Dim RegKeyVal As String
        Dim RetVal As String

        If bMachine Then
            RegKeyVal = Microsoft.Win32.Registry.GetValue(strMachineRegistryKey, sRegKeyName, "")
        Else
            RegKeyVal = Microsoft.Win32.Registry.GetValue(strRegistryKey, sRegKeyName, "")
        End If

        ' GetValue returns Nothing when the key is absent and "" when the value is absent. Both
        ' compare equal to "" in VB, so a missing key, a missing value and an empty stored string
        ' all yield sRegDefaultVal.
        If RegKeyVal = "" Then
            RegKeyVal = sRegDefaultVal
        End If
        RetVal = RegKeyVal
        Return RetVal

    End Function

    ''' <summary>
    ''' Returns False after showing an error dialog when the write fails, so callers need not report
    ''' it again.
    ''' </summary>
    Public Function SetRegSetting(ByVal sRegKeyName As String, ByVal sRegKeyVal As String) As Boolean
        SetRegSetting = False

        Try
            Microsoft.Win32.Registry.SetValue(strRegistryKey, sRegKeyName, sRegKeyVal, Microsoft.Win32.RegistryValueKind.String)
            SetRegSetting = True
        Catch exc As Exception
            SetRegSetting = False
            TampilError(exc.Message)
        End Try

        Return SetRegSetting

    End Function

    ''''<Summary>
    ''''Untuk menambahkan EventHandler pada semua Controls TextBox didalam Forms
    ''''</Summary>
    ''''<remarks>
    ''''Function ini dipanggil dengan parameter form yang dapat divariablekan.
    ''''Contoh Procedure yang memanggil function ini berbunyi seperti berikut:
    ''''<example>
    ''''Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    '''' EventHandlerReg(Me)
    ''''End Sub
    ''''</example>
    ''''</remarks>
    Public Sub EventHandlerReg(ByVal sender As Object)

        Dim objTextBox As TextBox
        Dim objIndivControl As Object


        ' Only direct children of sender are visited. TextBoxes inside panels or group boxes are
        ' not hooked, and sender must expose Controls.
        For Each objIndivControl In sender.Controls
            ' Exact type-name match, so classes derived from TextBox are excluded.
            If objIndivControl.GetType().ToString() = "System.Windows.Forms.TextBox" Then

                objTextBox = objIndivControl
                If objTextBox.Handle.ToString = 2 Then
                End If

                ' Removing before adding keeps one handler per event when this runs more than once
                ' for the same form.
                RemoveHandler objTextBox.Enter, AddressOf objTextbox_Enter
                AddHandler objTextBox.Enter, AddressOf objTextbox_Enter
                RemoveHandler objTextBox.Leave, AddressOf objTextbox_Leave
                AddHandler objTextBox.Leave, AddressOf objTextbox_Leave
            End If
        Next

        objTextBox = Nothing
        objIndivControl = Nothing

    End Sub

    ''''<Summary>
    ''''Routine/sub yang dipanggil saat Obyek textbox menjadi aktif
    ''''</Summary>
    Public Sub objTextbox_Enter(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim objTextbox As TextBox
        objTextbox = sender
        objTextbox.BackColor = Color.LavenderBlush
    End Sub

    ''''<Summary>
    ''''Routine/sub yang dipanggil saat Obyek textbox menjadi non aktif
    ''''</Summary>
    Public Sub objTextbox_Leave(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim objTextbox As TextBox
        objTextbox = sender
        ' Restores the system Window color, not whatever BackColor the box had before Enter.
        objTextbox.BackColor = Color.FromKnownColor(KnownColor.Window)

    End Sub

    ''''<Summary>
    ''''Menampilkan Information Pesan Kepada User
    ''''</Summary>
    Public Sub TampilInform(ByVal InformDescription As String)

        MsgBox(InformDescription + Space(20), MsgBoxStyle.Information, "Information!")

    End Sub

    ''''<Summary>
    ''''Menampilkan Pesan Konfirmasi Kepada User
    ''''</Summary>
    Public Function TampilConfirm(ByVal ConfirmDescription As String) As MsgBoxResult

        ' Returns MsgBoxResult.Yes or MsgBoxResult.No.
        TampilConfirm = MsgBox(ConfirmDescription + Space(20), MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "Confirm!")

    End Function

    ''''<Summary>
    ''''Menampilkan Pesan Error Kepada User
    ''''</Summary>
    Public Sub TampilError(ByVal ErrDescription As String)

        ' ERROR MESSAGE --------------------------------------
        MsgBox(ErrDescription + Space(20), MsgBoxStyle.Critical, "Error!")
        ' ERROR MESSAGE --------------------------------------

    End Sub
    Public Sub TampilError2(ByVal ErrTitle As String, ByVal ErrNumber As Long, ByVal ErrDescription As String)

        ' ERROR MESSAGE --------------------------------------
        MsgBox("Error Number: " & ErrNumber & vbCrLf & vbCrLf & ErrDescription & Space(20), MsgBoxStyle.Critical, ErrTitle)
        ' ERROR MESSAGE --------------------------------------

    End Sub


End Module
