' Supplies everything another part of the program needs to drive a chat client's windows: the
' Windows folder, the client's install folder, and its product version. It also provides window
' class names, captions, 1-based child indexes and numeric command codes. Most values are fixed. A
' few are chosen by the client's major version through the pattern PalMajorVer - 8, where case 0
' is version 8 and case 1 is version 9, and other versions fall to "Error" or 0. Computed values
' are cached in private fields on first read. Integer caches use 0 as "not yet set", so a result
' of 0 is recomputed on every read.
Imports System.Runtime.InteropServices
Imports System.IO
Imports Microsoft.Win32
Imports System.ComponentModel

Module mdlPalInfo

#Region "Windows Specific"
    ''' <summary>
    ''' Capacity of the folder-path buffer, matching the Windows path length limit.
    ''' </summary>
    Private Const MAX_PATH = 260

    Private Const SHGFP_TYPE_CURRENT = &H0

    Private Const CSIDL_WINDOWS = &H24

    ''' <summary>
    ''' Lazy caches: empty strings mean not yet read, and version fields of 0 mean not yet read.
    ''' </summary>
    Private _WinPath, _PalPath As String

    Private _PalMajorVer, _PalMinorVer As Integer

    Public Declare Function SHGetFolderPath Lib "shfolder.dll" Alias _
    "SHGetFolderPathA" (ByVal hwndOwner As Integer, ByVal _
    nFolder As Integer, ByVal hToken As Integer, ByVal _
    dwReserved As Integer, ByVal lpszPath As System.Text.StringBuilder) As Integer

    ''' <summary>
    ''' Reads a special-folder path identified by a CSIDL value into a fixed MAX_PATH buffer.
    ''' </summary>
    Private Function GetFolderPath(ByVal CSIDL As Integer) As String
        Dim Res As New System.Text.StringBuilder(MAX_PATH)
        ' The first open form's handle is the owner window, so at least one form must be open;
        ' with none, OpenForms(0) throws.
        SHGetFolderPath(CType( _
        My.Application.OpenForms(0).Handle, Int32), CSIDL, _
        SHGFP_TYPE_CURRENT, 0, Res)
        GetFolderPath = Res.ToString
    End Function

    ''' <summary>
    ''' Reports True only when the Windows folder has no SysWOW64 subfolder and the OS name does not
    ''' contain "x64"; either sign alone makes it False.
    ''' </summary>
    Public ReadOnly Property OSVer_x86() As Boolean
        Get
            Const SysWOW64SubDir As String = "\SysWOW64"
            Dim SysWOW64Dir As String = WinPath & SysWOW64SubDir
            Dim OSVerString As String = My.Computer.Info.OSFullName
            If Directory.Exists(SysWOW64Dir) Or InStr(OSVerString, "x64") Then
                Return False
            Else
                Return True
            End If
        End Get
    End Property

    Public ReadOnly Property WinPath() As String
        Get
            ' The folder is looked up once and reused.
            If _WinPath = "" Then
                _WinPath = GetFolderPath(CSIDL_WINDOWS)
            End If
            Return _WinPath
        End Get
    End Property

    Public ReadOnly Property PalPath() As String
        Get
            ' The "Not Found" marker is stored before the registry read, and PalMajorVer and
            ' PalMinorVer test for this exact text.
            If _PalPath = "" Then
                _PalPath = "Not Found"
                ReadString(My.Computer.Registry.CurrentUser.Name, "Software\Paltalk", "InstallerAppDir", _PalPath)
            End If

            Return _PalPath
        End Get
    End Property

    ''' <summary>
    ''' Reads the product version of the executable in the install folder and caches the major and
    ''' minor parts together. A missing install path or any exception from reading the file gives 0.
    ''' </summary>
    Public ReadOnly Property PalMajorVer() As Integer
        Get
            ' For an Integer, Nothing equals 0, so both an unread cache and a real 0 version
            ' trigger a new read.
            If _PalMajorVer = Nothing Then
                Dim palVer As Diagnostics.FileVersionInfo
                Try
                    If PalPath <> "Not Found" Then
                        palVer = FileVersionInfo.GetVersionInfo(PalPath & "\paltalk.exe")
                        _PalMajorVer = palVer.ProductMajorPart
                        _PalMinorVer = palVer.ProductMinorPart
                    Else
                        _PalMajorVer = 0
                    End If

                Catch
                    _PalMajorVer = 0
                End Try
            End If
            Return _PalMajorVer
        End Get
    End Property

    ''' <summary>
    ''' Reads only the minor part. If PalMajorVer ran first, this usually returns the value that
    ''' property already cached, unless the minor part is 0.
    ''' </summary>
    Public ReadOnly Property PalMinorVer() As Integer
        Get
            If _PalMinorVer = Nothing Then
                Dim palVer As Diagnostics.FileVersionInfo
                Try
                    If PalPath <> "Not Found" Then
                        palVer = FileVersionInfo.GetVersionInfo(PalPath & "\paltalk.exe")
                        _PalMinorVer = palVer.ProductMinorPart
                    Else
                        _PalMinorVer = 0
                    End If

                Catch
                    _PalMinorVer = 0
                End Try
            End If
            Return _PalMinorVer
        End Get
    End Property
#End Region

#Region "Palpath and Room Name"
    Private _RoomName As String
#End Region

#Region "WhatTheCaptions"
    ''' <summary>
    ''' Plain stored room name with no checks, so it is Nothing until something sets it.
    ''' </summary>
    Public Property RoomName() As String
        Get
            Return _RoomName
        End Get
        Set(ByVal value As String)
            _RoomName = value
        End Set
    End Property

    Public ReadOnly Property RoomListCaption() As String
        Get
            Return "Rooms List"
        End Get
    End Property

    ''' <summary>
    ''' Fixed count of 4; RoomBannerLoop, FileSendBannerLoop and RoomListBannerLoop all return the
    ''' same number.
    ''' </summary>
    Public ReadOnly Property RoomBannerLoop() As Integer
        Get
            Return 4
        End Get
    End Property

    Public ReadOnly Property FileSendBannerLoop() As Integer
        Get
            Return 4
        End Get
    End Property

    Public ReadOnly Property RoomListBannerLoop() As Integer
        Get
            Return 4
        End Get
    End Property

    ''' <summary>
    ''' "#32770" is the standard Windows dialog-box class, so this value is shared by
    ''' AwayMessageClass, BounceWindowClass and SendFileClass.
    ''' </summary>
    Public ReadOnly Property AwayMessageClass() As String
        Get
            Return "#32770"
        End Get
    End Property

    Public ReadOnly Property CreateAwayMessageCaption() As String
        Get
            Return "Create your own Away Message"
        End Get
    End Property

    Public ReadOnly Property ManAwayMessageCaption() As String
        Get
            Return "My Custom Away Messages"
        End Get
    End Property

    Public ReadOnly Property ManAwayListClass() As String
        Get
            Return "ListBox"
        End Get
    End Property

    Public ReadOnly Property CreateAwayClass() As String
        Get
            Return "Edit"
        End Get
    End Property

    ''' <summary>
    ''' Indexes count matching children from 1, so 1 is the first child of the given class. This is
    ''' why a fallback of 0 elsewhere in this module can never match in the child-window finders.
    ''' </summary>
    Public ReadOnly Property CreateAwayIndex() As Integer
        Get
            Return 1
        End Get
    End Property

    Public ReadOnly Property CreateAwayCloseIndex() As Integer
        Get
            Return 2
        End Get
    End Property

    Public ReadOnly Property CreateAwaySaveIndex() As Integer
        Get
            Return 1
        End Get
    End Property

    Public ReadOnly Property ManAwayCloseIndex() As Integer
        Get
            Return 1
        End Get
    End Property

    Public ReadOnly Property ManAwayRemoveIndex() As Integer
        Get
            Return 2
        End Get
    End Property

    Public ReadOnly Property ManAwayListIndex() As Integer
        Get
            Return 1
        End Get
    End Property

    ''' <summary>
    ''' Fixed class and caption for the client's main window; the caption is an exact title, not a
    ''' fragment.
    ''' </summary>
    Public ReadOnly Property PalMainClass() As String
        Get
            Return "SEINFELD_SUPERMAN"
        End Get
    End Property

    Public ReadOnly Property PalMainCaption() As String
        Get
            Return "Paltalk"
        End Get
    End Property

    Private _ChatRoomClass As String

    ''' <summary>
    ''' Chosen by major version and cached. For example, a version 9 executable gives 9 - 8 = 1, so
    ''' "DlgGroupChat Window Class" is used; version 7 or 10 caches "Error". No real window is
    ''' expected to have that class.
    ''' </summary>
    Public ReadOnly Property ChatRoomClass() As String
        Get
            If _ChatRoomClass = "" Then
                ' An unreadable version gives 0 - 8 = -8, which lands in Case Else as well.
                Select Case PalMajorVer - 8
                    Case 0
                        _ChatRoomClass = "My Window Class"
                    Case 1
                        _ChatRoomClass = "DlgGroupChat Window Class"
                    Case Else
                        _ChatRoomClass = "Error"
                End Select
            End If
            Return _ChatRoomClass
        End Get
    End Property

    Public ReadOnly Property SplitterClass() As String
        Get
            Return "WTL_SplitterWindow"
        End Get
    End Property

    ''' <summary>
    ''' RichEdit20A is the ANSI rich-edit control class and SysListView32 the standard list-view
    ''' class; both are compared by the class-name finders without regard to case.
    ''' </summary>
    Public ReadOnly Property ChatTextClass() As String
        Get
            Return "RichEdit20A"
        End Get
    End Property

    Public ReadOnly Property NicListClass() As String
        Get
            Return "SysListView32"
        End Get
    End Property

    Public ReadOnly Property BounceWindowClass() As String
        Get
            Return "#32770"
        End Get
    End Property

    Public ReadOnly Property BounceReasonClass() As String
        Get
            Return "Edit"
        End Get
    End Property

    Public ReadOnly Property ButtonClass() As String
        Get
            Return "Button"
        End Get
    End Property

    Public ReadOnly Property SendFileClass() As String
        Get
            Return "#32770"
        End Get
    End Property

    Public ReadOnly Property BounceReasonTextBoxClass() As String
        Get
            Return "Edit"
        End Get
    End Property

    ''' <summary>
    ''' Class of an embedded browser control.
    ''' </summary>
    Public ReadOnly Property BannerClass() As String
        Get
            Return "Internet Explorer_Server"
        End Get
    End Property
#End Region

#Region "WhatTheIndexes"

    Private _SendTextIndex As Integer

    ''' <summary>
    ''' Index 3 for both versions 8 and 9. Any other version gives 0, which is not cached and is
    ''' recomputed on each read.
    ''' </summary>
    Public ReadOnly Property SendTextIndex() As Integer
        Get
            If _SendTextIndex = Nothing Then
                Select Case PalMajorVer - 8
                    Case 0
                        _SendTextIndex = 3
                    Case 1
                        _SendTextIndex = 3
                    Case Else
                        _SendTextIndex = 0
                End Select
            End If
            Return _SendTextIndex
        End Get
    End Property

    Private _ReadTextIndex As Integer

    ''' <summary>
    ''' The read index differs by version: 2 under version 8 and 4 under version 9, counted among
    ''' children of the same class.
    ''' </summary>
    Public ReadOnly Property ReadTextIndex As Integer
        Get
            If _ReadTextIndex = Nothing Then
                Select Case PalMajorVer - 8
                    Case 0
                        _ReadTextIndex = 2
                    Case 1
                        _ReadTextIndex = 4
                    Case Else
                        _ReadTextIndex = 0
                End Select
            End If
            Return _ReadTextIndex
        End Get
    End Property

    Public ReadOnly Property NicListIndex() As Integer
        Get
            Return 1
        End Get
    End Property

    Public ReadOnly Property BounceCloseIndex() As Integer
        Get
            Return 1
        End Get
    End Property

    Public ReadOnly Property BounceCancelButtonIndex() As Integer
        Get
            Return 2
        End Get
    End Property

    Private _SplitterIndex As Integer

    ''' <summary>
    ''' Version 8 gives 3 and version 9 gives 4. Other versions give 0, which never matches and is
    ''' recomputed each time.
    ''' </summary>
    Public ReadOnly Property SplitterIndex() As Integer
        Get
            If _SplitterIndex = Nothing Then
                Select Case PalMajorVer - 8
                    Case 0
                        _SplitterIndex = 3
                    Case 1
                        _SplitterIndex = 4
                    Case Else
                        _SplitterIndex = 0
                End Select

            End If
            Return _SplitterIndex
        End Get
    End Property

    Public ReadOnly Property BounceReasonIndex() As Integer
        Get
            Return 1
        End Get
    End Property

    Public ReadOnly Property BannerIndex() As Integer
        Get
            Return 1
        End Get
    End Property
#End Region

#Region "Click Codes"
    ''' <summary>
    ''' Fixed numeric codes returned as they stand. Unlike the version-switched entries in this
    ''' region, they do not change with PalMajorVer.
    ''' </summary>
    Public ReadOnly Property IMPalFromMainCommand() As Integer
        Get
            Return 32814
        End Get
    End Property

    Public ReadOnly Property AddPalFromMainCommand() As Integer
        Get
            Return 33208
        End Get
    End Property

    ''' <summary>
    ''' Same code for versions 8 and 9; other versions give 0, and that 0 is not cached.
    ''' </summary>
    Private _AddAwayMessage As Integer
    Public ReadOnly Property AddAwayMessage() As Integer
        Get
            If _AddAwayMessage = Nothing Then
                Select Case PalMajorVer - 8
                    Case 0
                        _AddAwayMessage = 33286
                    Case 1
                        _AddAwayMessage = 33286
                    Case Else
                        _AddAwayMessage = 0
                End Select
            End If
            Return _AddAwayMessage
        End Get
    End Property

    Public ReadOnly Property ManageAwayMessage() As Integer
        Get
            Return 33313
        End Get
    End Property

    Public ReadOnly Property RedDotCommand() As Integer
        Get
            Return 32946
        End Get
    End Property

    Public ReadOnly Property BounceCommand() As Integer
        Get
            Return 32947
        End Get
    End Property

    Public ReadOnly Property ViewVideoCommand() As Integer
        Get
            Return 32905
        End Get
    End Property

    Public ReadOnly Property IMfromRoomCommand() As Integer
        Get
            Return 32901
        End Get
    End Property

    Public ReadOnly Property WhisperInRoomCommand() As Integer
        Get
            Return 33152
        End Get
    End Property

    Public ReadOnly Property SendFilefromRoomCommand() As Integer
        Get
            Return 32902
        End Get
    End Property

    Public ReadOnly Property AddPalfromRoomCommand() As Integer
        Get
            Return 32898
        End Get
    End Property

    Public ReadOnly Property IgnoreInRoomCommand() As Integer
        Get
            Return 33003
        End Get
    End Property

    Public ReadOnly Property InviteToRoomCommand() As Integer
        Get
            Return 32989
        End Get
    End Property

    Public ReadOnly Property RaiseHandCommand() As Integer
        Get
            Return 33025
        End Get
    End Property

    Private _LockMicCommand As Integer
    ''' <summary>
    ''' The code differs by version: 33239 under version 8 and 33340 under version 9.
    ''' </summary>
    Public ReadOnly Property LockMicCommand() As Integer
        Get
            If _LockMicCommand = Nothing Then
                Select Case PalMajorVer - 8
                    Case 0
                        _LockMicCommand = 33239
                    Case 1
                        _LockMicCommand = 33340
                    Case Else
                        _LockMicCommand = 0
                End Select
            End If
            Return _LockMicCommand
        End Get
    End Property

    Private _ReleaseMicCommand As Integer
    ''' <summary>
    ''' Under version 8 this returns 33239, the same number LockMicCommand returns for that version;
    ''' version 9 has a separate code.
    ''' </summary>
    Public ReadOnly Property ReleaseMicCommand() As Integer
        Get
            If _ReleaseMicCommand = Nothing Then
                Select Case PalMajorVer - 8
                    Case 0
                        _ReleaseMicCommand = 33239
                    Case 1
                        _ReleaseMicCommand = 33343
                    Case Else
                        _ReleaseMicCommand = 0
                End Select
            End If
            Return _ReleaseMicCommand
        End Get
    End Property

    Public ReadOnly Property StartWebCamCommand() As Integer
        Get
            Return 33027
        End Get
    End Property

    Public ReadOnly Property AutoScrollCommand() As Integer
        Get
            Return 32994
        End Get
    End Property

    Public ReadOnly Property TimeStampCommand() As Integer
        Get
            Return 33114
        End Get
    End Property

    Public ReadOnly Property TextOnJoinCommand() As Integer
        Get
            Return 33112
        End Get
    End Property

    ''' <summary>
    ''' Switches on PalMajorVer itself rather than on PalMajorVer - 8 and keeps no cache. Only
    ''' version 9 gets a code; every other version gets 0.
    ''' </summary>
    Public ReadOnly Property TextOnExitCommand() As Integer
        Get
            Select Case PalMajorVer
                Case 9
                    Return 33402
                Case Else
                    Return 0
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Same rule as TextOnExitCommand: only major version 9 yields a code.
    ''' </summary>
    Public ReadOnly Property TextOnStartCamCommand() As Integer
        Get
            Select Case PalMajorVer
                Case 9
                    Return 33570
                Case Else
                    Return 0
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Version 9 gives 33571, one above the start-camera code; other versions give 0.
    ''' </summary>
    Public ReadOnly Property TextOnStopCamCommand() As Integer
        Get
            Select Case PalMajorVer
                Case 9
                    Return 33571
                Case Else
                    Return 0
            End Select
        End Get
    End Property

    ''' <summary>
    ''' The remaining codes are fixed and apply to every version.
    ''' </summary>
    Public ReadOnly Property MuteSoundCommand() As Integer
        Get
            Return 33118
        End Get
    End Property

    Public ReadOnly Property MuteMessageRingCommand() As Integer
        Get
            Return 33116
        End Get
    End Property

    Public ReadOnly Property AddToFavsCommand() As Integer
        Get
            Return 33173
        End Get
    End Property

    Public ReadOnly Property ManageFavsCommand() As Integer
        Get
            Return 33278
        End Get
    End Property

    Public ReadOnly Property RemoveAllHandsCommand() As Integer
        Get
            Return 32995
        End Get
    End Property

    Public ReadOnly Property RemoveAllMicsCommand() As Integer
        Get
            Return 32996
        End Get
    End Property

    Public ReadOnly Property GiveAllMicsCommand() As Integer
        Get
            Return 32997
        End Get
    End Property

    Public ReadOnly Property AdminConsoleCommand() As Integer
        Get
            Return 32998
        End Get
    End Property
#End Region

End Module
