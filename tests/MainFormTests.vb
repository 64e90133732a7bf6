''' <summary>
''' The main form, as My.Application starts it, on the sample desktop and the client stand-in.
''' </summary>
Public Class MainFormTests

    <Fact>
    Public Sub FormShowsClientInfoAndSelectsATypedNick()
        Using Form As New frmMain()
            Form.Show()
            ' Show runs frmMain_Load, which fills lblInfo; "(32-bit)" holds while WINDIR has no
            ' SysWOW64 folder.
            Assert.Contains("Client version: 9.3", Form.lblInfo.Text)
            Assert.Contains("DlgGroupChat Window Class", Form.lblInfo.Text)
            Assert.Contains("(32-bit)", Form.lblInfo.Text)

            ' Both boxes are typed in lower case: the room matches part of its caption in any
            ' case, and the status shows the nick as its list row spells it, Carol_77.
            Form.txtRoom.Text = "coffee house"
            Form.txtNick.Text = "carol_77"
            Form.btnFind.PerformClick()
            Assert.Equal("coffee house", RoomName)
            Assert.Equal("Selected: Carol_77", Form.lblStatus.Text)
        End Using
    End Sub

    <Fact>
    Public Sub FormSaysWhichIsMissing()
        Using Form As New frmMain()
            Form.Show()
            Form.txtRoom.Text = "No Such Room"
            Form.txtNick.Text = "Bob"
            Form.btnFind.PerformClick()
            Assert.Equal("Room not found: No Such Room", Form.lblStatus.Text)

            ' "Coffee" does find a room, so the empty nick reaches SLVItemIndex and fails there,
            ' giving the nick message with nothing after the colon.
            Form.txtRoom.Text = "Coffee"
            Form.txtNick.Text = ""
            Form.btnFind.PerformClick()
            Assert.Equal("Nick not found in Coffee: ", Form.lblStatus.Text)
        End Using
    End Sub

    ''' <summary>
    ''' Runs the program's own My.Application, as its Main does, and closes what it shows.
    ''' </summary>
    <Fact>
    Public Sub ProgramStartsWithTheMainForm()
        Dim Shown As String = Nothing
        ' Run blocks until the main form closes, so this timer, ticking on that same message loop
        ' after half a second, closes every open form and keeps the last visible one's type and
        ' caption.
        Dim Closer As New Windows.Forms.Timer With {.Interval = 500}
        AddHandler Closer.Tick,
            Sub()
                Closer.Stop()
                For Each Open As Windows.Forms.Form In Windows.Forms.Application.OpenForms.Cast(Of Windows.Forms.Form).ToList()
                    If Open.Visible Then Shown = Open.GetType().Name & ": " & Open.Text
                    Open.Close()
                Next
            End Sub
        Closer.Start()
        Call New PalTalkRoomFTP.My.MyApplication().Run(New String() {})
        Assert.Equal("frmMain: Room Nick Finder", Shown)
    End Sub

End Class
