''' <summary>
''' The main window: shows what mdlPalInfo finds of the client and of Windows, and looks a nick up
''' in a room's nick list, selecting its row.
''' </summary>
Public Class frmMain

    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        lblInfo.Text = "Client folder: " & PalPath & vbCrLf & _
            "Client version: " & PalMajorVer & "." & PalMinorVer & vbCrLf & _
            "Room window class: " & ChatRoomClass & vbCrLf & _
            "Windows folder: " & WinPath & " (" & If(OSVer_x86, "32-bit", "64-bit") & ")"
    End Sub

    ''' <summary>
    ''' Finds the nick list of the room whose caption holds the room box's text, then selects the
    ''' nick box's row and reads the selected nick back.
    ''' </summary>
    Private Sub btnFind_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnFind.Click
        Dim NicListHnd As Integer
        Dim ItemIndex As Integer
        RoomName = txtRoom.Text
        NicListHnd = SubFormHndByClassNameWithMWClassWithPartialMWCaption(ChatRoomClass, RoomName, NicListClass, NicListIndex)
        If NicListHnd = 0 Then
            lblStatus.Text = "Room not found: " & RoomName
        ElseIf Not SLVItemIndex(NicListHnd, txtNick.Text, ItemIndex) Then
            lblStatus.Text = "Nick not found in " & RoomName & ": " & txtNick.Text
        Else
            HighLightSLVItem(NicListHnd, ItemIndex)
            lblStatus.Text = "Selected: " & GetSLVSelectedItem(NicListHnd)
        End If
    End Sub

End Class
