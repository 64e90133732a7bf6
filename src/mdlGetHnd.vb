' Finds window handles in another application through the user32 functions declared at the end of
' the module. Each SubFormHnd function first finds a top-level window by exact caption, class,
' class plus caption, or class plus a caption fragment, or takes a handle directly. It then walks
' that window's children with EnumChildWindows and stops at the Nth child whose class name or text
' matches. MWPartialCap and GetAllMWByClass instead walk every top-level window with EnumWindows
' and return all matches. The callbacks cannot receive the search terms, so each search stores its
' terms and running count in module fields first, which means two searches must not run at once.
Imports System.Text
Imports System.Runtime.InteropServices

Module mdlGetHnd
    ''' <summary>
    ''' Class name that FindMWClassNames compares against; it must be set before EnumWindows starts.
    ''' </summary>
    Private MWClassName As String

    Private MWPartialCaption As String

    ''' <summary>
    ''' Handles collected by FindMWPartialCaptions. A one-element array holding 0 means nothing was
    ''' found, so callers get {0} rather than an empty array when there are no matches.
    ''' </summary>
    Private wHndPartialCap() As Integer

    Private wHndClassName() As Integer

#Region "Child Windows Enumeration declarations"

    ''' <summary>
    ''' Buffer size passed to every class-name and text read; longer names or captions are cut to
    ''' fit, so they can stop matching.
    ''' </summary>
    Private Const StringBufferLength As Integer = 255

    Private SFClassName As String
    
    Private SFCaption As String
    
    ''' <summary>
    ''' Result of the current child search. It stays 0 when the walk ends without reaching the
    ''' requested match.
    ''' </summary>
    Private SFHnd As Integer = 0
    
    ''' <summary>
    ''' Which match to return, counted from 1. A value of 0 or less never equals SFClassHit, so the
    ''' search walks every child and returns 0.
    ''' </summary>
    Private SFClassIndex As Integer
    
    ''' <summary>
    ''' Running count of children matched so far. Every public finder resets it to 0 before
    ''' enumerating, so a previous search's count cannot carry over.
    ''' </summary>
    Private SFClassHit As Integer

    Private Const WM_GETTEXT As Integer = &HD


    ''' <summary>
    ''' Each finder resets the shared fields in the same order: result, hit count, wanted index,
    ''' then search term. Only then does it enumerate, because the callback reads those fields
    ''' during the walk.
    ''' </summary>
    Public Function SubFormHndByClassNameWithMWCaption(ByVal MainWindowCaption As String, ByVal SubFormClass As String, ByVal SubFormClassIndex As Integer) As Integer


        SFHnd = 0
        SFClassHit = 0
        SFClassIndex = SubFormClassIndex
        SFClassName = SubFormClass
        ' If the main window is not found, nothing is searched: a parent of 0 would make
        ' EnumChildWindows walk the top-level windows instead.
        Dim MWHnd As Integer = GetwHndByCaption(MainWindowCaption)
        If MWHnd <> 0 Then EnumChildWindows(MWHnd, AddressOf EnumChildWindowByClassName, 0)
        Return SFHnd

    End Function

    ''' <summary>
    ''' Same flow as the class-name finders, but it fills SFCaption and uses
    ''' EnumChildWindowByCaption, so children are matched on their window text.
    ''' </summary>
    Public Function SubFormHndByCaptionWithMWCaption(ByVal MainWindowCaption As String, ByVal SubFormCaption As String, ByVal SubFormClassIndex As Integer) As Integer

        SFHnd = 0
        SFClassHit = 0
        SFClassIndex = SubFormClassIndex
        SFCaption = SubFormCaption
        Dim MWHnd As Integer = GetwHndByCaption(MainWindowCaption)
        If MWHnd <> 0 Then EnumChildWindows(MWHnd, AddressOf EnumChildWindowByCaption, 0)
        Return SFHnd

    End Function

    Public Function SubFormHndByClassNameWithMWClass(ByVal MainWindowClass As String, ByVal SubFormClass As String, ByVal SubFormClassIndex As Integer) As Integer

        SFHnd = 0
        SFClassHit = 0
        SFClassIndex = SubFormClassIndex
        SFClassName = SubFormClass
        Dim MWHnd As Integer = GetwHndByClassName(MainWindowClass)
        If MWHnd <> 0 Then EnumChildWindows(MWHnd, AddressOf EnumChildWindowByClassName, 0)
        Return SFHnd

    End Function

    Public Function SubFormHndByCaptionWithMWClass(ByVal MainWindowClass As String, ByVal SubFormCaption As String, ByVal SubFormClassIndex As Integer) As Integer

        SFHnd = 0
        SFClassHit = 0
        SFClassIndex = SubFormClassIndex
        SFCaption = SubFormCaption
        Dim MWHnd As Integer = GetwHndByClassName(MainWindowClass)
        If MWHnd <> 0 Then EnumChildWindows(MWHnd, AddressOf EnumChildWindowByCaption, 0)
        Return SFHnd

    End Function

    ''' <summary>
    ''' The main window is the first top-level window whose title contains MainWindowCaption and
    ''' whose class equals MainWindowClass, both compared without regard to case.
    ''' </summary>
    Public Function SubFormHndByClassNameWithMWClassWithPartialMWCaption(ByVal MainWindowClass As String, ByVal MainWindowCaption As String, ByVal SubFormClass As String, ByVal SubFormClassIndex As Integer) As Integer

        SFHnd = 0
        SFClassHit = 0
        SFClassIndex = SubFormClassIndex
        SFClassName = SubFormClass
        Dim MWHnd As Integer = GetwHndByClassNameByPartialCap(MainWindowClass, MainWindowCaption)
        If MWHnd <> 0 Then EnumChildWindows(MWHnd, AddressOf EnumChildWindowByClassName, 0)
        Return SFHnd

    End Function

    Public Function SubFormHndByClassNameWithMWClassWithMWCaption(ByVal MainWindowClass As String, ByVal MainWindowCaption As String, ByVal SubFormClass As String, ByVal SubFormClassIndex As Integer) As Integer

        SFHnd = 0
        SFClassHit = 0
        SFClassIndex = SubFormClassIndex
        SFClassName = SubFormClass
        Dim MWHnd As Integer = GetwHndByClassNameByCaption(MainWindowClass, MainWindowCaption)
        If MWHnd <> 0 Then EnumChildWindows(MWHnd, AddressOf EnumChildWindowByClassName, 0)
        Return SFHnd

    End Function

    Public Function SubFormHndByCaptionWithMWClassWithMWCaption(ByVal MainWindowClass As String, ByVal MainWindowCaption As String, ByVal SubFormCaption As String, ByVal SubFormClassIndex As Integer) As Integer

        SFHnd = 0
        SFClassHit = 0
        SFClassIndex = SubFormClassIndex
        SFCaption = SubFormCaption
        Dim MWHnd As Integer = GetwHndByClassNameByCaption(MainWindowClass, MainWindowCaption)
        If MWHnd <> 0 Then EnumChildWindows(MWHnd, AddressOf EnumChildWindowByCaption, 0)
        Return SFHnd

    End Function

    ''' <summary>
    ''' The caller supplies the parent handle, so there is no lookup and no zero check before
    ''' enumerating.
    ''' </summary>
    Public Function SubFormHndByClassNameWithMWHnd(ByVal Hnd As Integer, ByVal SubFormClass As String, ByVal SubFormClassIndex As Integer) As Integer

        SFHnd = 0
        SFClassHit = 0
        SFClassIndex = SubFormClassIndex
        SFClassName = SubFormClass
        EnumChildWindows(Hnd, AddressOf EnumChildWindowByClassName, 0)
        Return SFHnd

    End Function

    Public Function SubFormHndByCaptionWithMWHnd(ByVal Hnd As Integer, ByVal SubFormCaption As String, ByVal SubFormClassIndex As Integer) As Integer

        SFHnd = 0
        SFClassHit = 0
        SFClassIndex = SubFormClassIndex
        SFCaption = SubFormCaption
        EnumChildWindows(Hnd, AddressOf EnumChildWindowByCaption, 0)
        Return SFHnd

    End Function

    ''' <summary>
    ''' Child callback for class-name searches. For example, with SFClassName "Edit", SFClassIndex 2
    ''' and children Edit, Button, Edit, the first Edit makes SFClassHit 1. The second makes it 2,
    ''' so that handle is stored and the walk stops.
    ''' </summary>
    Private Function EnumChildWindowByClassName(ByVal hChild As Integer, ByVal lParam As Integer) As Integer

        Dim sClassName As New StringBuilder(StringBufferLength)
        GetClassName(hChild, sClassName, StringBufferLength)
        ' LCase on both sides makes the class comparison ignore case.
        If LCase(sClassName.ToString) = LCase(SFClassName) Then
            SFClassHit = SFClassHit + 1
            If SFClassHit = SFClassIndex Then
                SFHnd = hChild
                ' Returning 0 tells EnumChildWindows to stop. Returning 1 below keeps it going.
                Return 0
            End If
        End If
        Return 1

    End Function

    ''' <summary>
    ''' Child callback for caption searches; it uses the same hit counting as the class-name
    ''' callback.
    ''' </summary>
    Private Function EnumChildWindowByCaption(ByVal hChild As Integer, ByVal lParam As Integer) As Integer

        Dim sWindowName As New StringBuilder(StringBufferLength)
        ' WM_GETTEXT is sent to read a child's text, with the buffer size as wParam, since child
        ' controls are not top-level windows.
        SendMessageString(hChild, WM_GETTEXT, StringBufferLength, sWindowName)
        If LCase(sWindowName.ToString) = LCase(SFCaption) Then
            SFClassHit = SFClassHit + 1
            If SFClassHit = SFClassIndex Then
                SFHnd = hChild
                Return 0
            End If
        End If
        Return 1

    End Function

    Private Function GetwHndByCaption(ByVal MWCaption As String) As Integer
        ' A class argument of 0 means any class, so only the caption must match, exactly but
        ' without regard to case.
        Return FindWindowNullClassName(0, MWCaption)
    End Function

    Private Function GetwHndByClassName(ByVal MWClassName As String) As Integer
        ' A caption argument of 0 means any title, so the first top-level window of that class is
        ' returned.
        Return FindWindowNullWindowCaption(MWClassName, 0)
    End Function

    Private Function GetwHndByClassNameByCaption(ByVal MWClassName As String, ByVal MWCaption As String) As Integer
        Return FindWindow(MWClassName, MWCaption)
    End Function

    ''' <summary>
    ''' Collects every top-level window whose title contains KnownCaption, then returns the first
    ''' whose class name equals ClassName, ignoring case. Returns 0 when none qualifies.
    ''' </summary>
    Private Function GetwHndByClassNameByPartialCap(ByVal ClassName As String, ByVal KnownCaption As String) As Integer
        Dim tempClassBuffer As System.Text.StringBuilder
        Dim currentChild As Integer
        Dim partialCaptionhWnds() As Integer = {0}
        ' An empty ClassName skips the search entirely, and the function ends without an explicit
        ' return value.
        If Not ClassName = "" Then
            tempClassBuffer = New System.Text.StringBuilder(StringBufferLength)
            GetwHndByPartialCaption(KnownCaption, partialCaptionhWnds)
            For Each currentChild In partialCaptionhWnds
                ' The same buffer is reused for each candidate, and each call writes that window's
                ' class name into it.
                GetClassName(currentChild, tempClassBuffer, StringBufferLength)
                If ClassName.ToLower = tempClassBuffer.ToString.ToLower Then
                    Return currentChild
                End If
            Next
            Return 0
        Else

        End If

    End Function

    ''' <summary>
    ''' Returns every matching top-level handle in enumeration order, or {0} when no title contains
    ''' KnownCaption.
    ''' </summary>
    Public Function MWPartialCap(ByVal KnownCaption As String) As Integer()
        Dim partialCaptionhWnds() As Integer = {0}
        GetwHndByPartialCaption(KnownCaption, partialCaptionhWnds)
        Return partialCaptionhWnds


    End Function


    ''' <summary>
    ''' Returns every top-level window of the given class, or {0} when none match; the match ignores
    ''' case.
    ''' </summary>
    Public Function GetAllMWByClass(ByVal MWClassName As String) As Integer()
        Dim classNamehWnds() As Integer = {0}
        GetwHndByClassName(MWClassName, classNamehWnds)
        Return classNamehWnds
    End Function

#End Region

#Region "All Window Enumerations"

    ''' <summary>
    ''' Copies the search term to the module field that the callback reads, runs the enumeration,
    ''' and hands back the collected array. Any exception returns False with wHnd left as the caller
    ''' passed it.
    ''' </summary>
    Private Function GetwHndByPartialCaption(ByVal PartialCaption As String, ByRef wHnd() As Integer) As Boolean
        Try
            MWPartialCaption = PartialCaption
            FindMWPartialCaption()
            wHnd = wHndPartialCap
            Return True
        Catch
            Return False
        End Try
    End Function

    Private Function GetwHndByClassName(ByVal ClassName As String, ByRef wHnd() As Integer) As Boolean
        Try
            MWClassName = ClassName
            FindMWClassName()
            wHnd = wHndClassName
            Return True
        Catch
            Return False
        End Try
    End Function

    Private Sub FindMWPartialCaption()
        ' Resets the list to the single-zero empty state before each enumeration, so earlier
        ' results are discarded.
        ReDim wHndPartialCap(0)
        EnumWindows(AddressOf FindMWPartialCaptions, 0)
    End Sub

    Private Sub FindMWClassName()
        ReDim wHndClassName(0)
        EnumWindows(AddressOf FindMWClassNames, 0)
    End Sub

    ''' <summary>
    ''' An empty caption makes the callback return False on the first window, which stops
    ''' EnumWindows at once and leaves the list as {0}.
    ''' </summary>
    Private Function FindMWPartialCaptions(ByVal hWnd As Integer, ByVal lParam As Integer) As Boolean

        If Not MWPartialCaption = "" Then

            Dim hwndTitle As New System.Text.StringBuilder(StringBufferLength)
            Dim FoundWindowTitle As String = String.Empty
            GetWindowText(hWnd, hwndTitle, StringBufferLength)
            FoundWindowTitle = hwndTitle.ToString.ToLower
            ' InStr returns the 1-based position of the fragment, or 0 when it is absent; any
            ' nonzero position counts as a match. Both sides are lowercased first.
            If InStr(FoundWindowTitle, MWPartialCaption.ToLower) Then
                ' The first match replaces the 0 placeholder. Later matches grow the array by one
                ' and write into the new last slot.
                If wHndPartialCap.Length = 1 And wHndPartialCap(0) = 0 Then
                    wHndPartialCap(0) = hWnd
                Else
                    ReDim Preserve wHndPartialCap(wHndPartialCap.Length)
                    Try

                        wHndPartialCap(wHndPartialCap.Length - 1) = hWnd
                    Catch

                    End Try
                End If
            End If

            Return True
        Else
            Return False

        End If
    End Function

    ''' <summary>
    ''' Top-level callback for class searches. Every window is checked, and True continues the walk;
    ''' an exception returns False and ends it.
    ''' </summary>
    Private Function FindMWClassNames(ByVal hWnd As Integer, ByVal lParam As Integer) As Boolean
        Try
            Dim classNameBuffer As New StringBuilder(StringBufferLength)
            GetClassName(hWnd, classNameBuffer, StringBufferLength)
            If LCase(classNameBuffer.ToString) = LCase(MWClassName) Then
                If wHndClassName.Length = 1 And wHndClassName(0) = 0 Then
                    wHndClassName(0) = hWnd
                Else
                    ReDim Preserve wHndClassName(wHndClassName.Length)
                    wHndClassName(wHndClassName.Length - 1) = hWnd
                End If
            End If

            Return True
        Catch
            Return False
        End Try
    End Function

#Region "Declarations"

    ''' <summary>
    ''' Callback shape for EnumChildWindows: a nonzero return continues the walk and 0 stops it.
    ''' </summary>
    Public Delegate Function EnumChildWindowsCallback(ByVal hWnd As Integer, ByVal lParam As Integer) As Integer


    Public Declare Function EnumChildWindows Lib "user32.dll" _
           (ByVal hWndParent As Integer, ByVal _
            lpEnumFunc As EnumChildWindowsCallback, _
            ByVal lParam As Integer) As Integer

    ''' <summary>
    ''' Callback shape for EnumWindows, where returning False stops the walk.
    ''' </summary>
    Public Delegate Function EnumWindowsCallback(ByVal hWnd As Integer, ByVal lParam As Integer) As Boolean


    Public Declare Function EnumWindows Lib "user32.dll" _
            (ByVal callback As EnumWindowsCallback, ByVal lParam As Integer) _
            As Integer

    ''' <summary>
    ''' ANSI form of GetClassName, filling the StringBuilder with up to cch characters.
    ''' </summary>
    Public Declare Function GetClassName Lib "user32.dll" Alias "GetClassNameA" _
        (ByVal hwnd As Integer, ByVal lpClassName As System.Text.StringBuilder _
        , ByVal cch As Integer) As Integer

    Public Declare Auto Function FindWindow Lib "user32.dll" (ByVal lpClassName _
        As String, ByVal lpWindowName As String) As Integer

    ''' <summary>
    ''' Two extra FindWindow declarations take an Integer in place of one string, so 0 can be passed
    ''' where the API accepts a null pointer.
    ''' </summary>
    Public Declare Auto Function FindWindowNullClassName Lib "user32.dll" Alias "FindWindow" (ByVal lpClassName As Integer, ByVal lpWindowName As String) As Integer

    Public Declare Auto Function FindWindowNullWindowCaption Lib "user32.dll" Alias "FindWindow" (ByVal lpClassName As String, ByVal lpWindowName As Integer) As Integer

    Public Declare Function SendMessage Lib "USER32" Alias "SendMessageA" (ByVal hwnd _
    As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam _
    As Integer) As Integer

    ''' <summary>
    ''' Passing a StringBuilder as lParam lets WM_GETTEXT write the window text into it.
    ''' </summary>
    Public Declare Function SendMessageString Lib "USER32" Alias "SendMessageA" (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As System.Text.StringBuilder) As Integer

    Public Declare Function SendMessageByString Lib "USER32" Alias "SendMessageA" (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As String) As Integer


    Public Declare Sub GetWindowText Lib "user32.dll" Alias "GetWindowTextA" (ByVal hWnd As Integer, ByVal lpString As System.Text.StringBuilder, ByVal nMaxCount As Integer)

#End Region
#End Region

End Module
