Option Compare Text
Option Strict On
Option Explicit On

Imports System.Drawing
Imports System.IO
Imports System.Windows.Forms

Public Class SoftInterface
#Region "Window Functions"


    '*******************************************************************************************************
    'Functions for working with main Win32 Input Window
    '*******************************************************************************************************

    Private Declare Function SetWindowPos Lib "user32" (ByVal hwnd As Integer, ByVal hWndInsertAfter As Integer, ByVal X As Integer, ByVal Y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal wFlags As Integer) As Integer
    Private Declare Function GetSystemMetrics Lib "user32" (ByVal nIndex As Integer) As Integer

    ''' <summary>
    ''' These are hWndInsertAfter values and SetWindowPos flag bits.
    ''' </summary>
    Private Const hWnd_NOTOPMOST As Short = -2
    Private Const hWnd_TOP As Short = 0
    Private Const hWnd_TOPMOST As Short = -1
    Private Const SWP_SHOWWINDOW As Short = &H40S
    Private Const SWP_HIDEWINDOW As Short = &H80S
    Private Const SWP_NOMOVE As Short = &H2S
    Private Const SWP_NOSIZE As Short = &H1S

    'Window mode switcher
    Public Shared Sub WinFull(ByVal GlbForm As System.Windows.Forms.Form, Optional ByVal MakeVisible As Boolean = True) 'Handle of form to fullscreen, true/false no param (visible or not?)
        ' Any failing step is skipped and the rest of the switch still runs.
        On Error Resume Next
        GlbForm.FormBorderStyle = FormBorderStyle.None 'Remove border
        Dim MName As String
        Dim mScreen As Screen
        Dim I As Integer
        MName = CStr(Reg.GetValue(True, "Options\WindowsModes", "FullScreenMonitor", "Primary")) 'EN only (documentation)
        'Get default screen currently running Win32Input
        If MName = "Primary" Then
            ' The "Primary" setting picks the screen that holds Helper.ProcessorHwnd. Any other
            ' name starts from the primary screen and is replaced only if a device name matches
            ' below.
            mScreen = Screen.FromHandle(Helper.ProcessorHwnd) 'Currently on same screen as Win32Input (or exact center of it?)
        Else
            mScreen = Screen.PrimaryScreen 'Default to primary monitor
        End If
        'If we have more than one screen..
        If Screen.AllScreens.Length > 1 Then
            'Using a named/other than primary monitor...
            If MName > "" And MName <> "Primary" Then
                'Find a match
                For I = 0 To Screen.AllScreens.Length - 1
                    ' Option Compare Text makes this a case-insensitive substring test, and the
                    ' first screen in AllScreens order wins. For example, "DISPLAY1" would also
                    ' match a device named DISPLAY10.
                    If InStr(Screen.AllScreens(I).DeviceName, MName) > 0 Then
                        mScreen = Screen.AllScreens(I)
                        Exit For
                    End If
                Next I
            End If
        End If
        'Change to fullsize
        SetWindowPos(GlbForm.Handle.ToInt32, hWnd_TOP, mScreen.Bounds.X, mScreen.Bounds.Y, mScreen.Bounds.Width, mScreen.Bounds.Height, SWP_HIDEWINDOW)
        ' SetWindowPos applied the bounds with SWP_HIDEWINDOW, and Show reveals the form only
        ' after it is already sized. With MakeVisible False the form stays hidden.
        If MakeVisible Then GlbForm.Show()
        If Not MakeVisible = False Then GlbForm.Visible = True
        'Got issue sometimes with still showing windows frame, so even if not set as system form, set top just in case
        GlbForm.TopLevel = True
        GlbForm.TopMost = True
    End Sub
    'Window mode switcher
    Public Shared Sub WinFullAnyWindows(ByVal GlbForm As System.Windows.Forms.Form) 'Handle of form to fullscreen, true/false no param (visible or not?)
        On Error Resume Next
        GlbForm.FormBorderStyle = FormBorderStyle.None 'Remove border
        ' The target is whichever screen currently holds this form.
        Dim MyScreen As Screen = Screen.FromHandle(GlbForm.Handle)
        'Change to fullsize
        SetWindowPos(GlbForm.Handle.ToInt32, hWnd_TOP, MyScreen.Bounds.X, MyScreen.Bounds.Y, MyScreen.Bounds.Width, MyScreen.Bounds.Height, SWP_HIDEWINDOW)
        GlbForm.Show()
        GlbForm.Visible = True
        'Got issue sometimes with still showing windows frame, so even if not set as system form, set top just in case
        GlbForm.TopLevel = True
        GlbForm.TopMost = True
    End Sub

    'Also use editform to set monitor - find a named monitor or return primary
    Public Shared Sub FormMonitor(ByVal GlbForm As System.Windows.Forms.Form)
        'Sets a (form) to a given monitor, size and position, loading / saving to reg at start and end of use
        On Error Resume Next
        Dim WinState As Integer
        Dim MName As String
        Dim mDestination As New Rectangle
        ' The primary screen is kept when there is one screen or no device name matches.
        Dim mScreen As Screen = Screen.PrimaryScreen 'Default to primary
        Dim I As Integer
        Dim MyForm As Form
        MyForm = GlbForm
        If Screen.AllScreens.Length > 1 Then
            ' The monitor name is stored per form as <form name>Monitor, and is only read when
            ' more than one screen exists.
            MName = CStr(Reg.GetValue(True, "Options\WindowsModes", MyForm.Name & "Monitor", "Primary")) 'EN only (documentation)
            'Using a named monitor...
            If MName > "" And MName <> "Primary" Then
                'Find a match
                For I = 0 To Screen.AllScreens.Length - 1
                    If InStr(Screen.AllScreens(I).DeviceName, MName) > 0 Then
                        mScreen = Screen.AllScreens(I)
                        Exit For
                    End If
                Next I
            End If
        End If
        'Get last saved position if any
        mDestination = ReadWindowLocation(GlbForm, mScreen.Bounds)
        'Off screen check
        If mScreen.Primary Then
            ' On the primary screen only a position at or past the right or bottom edge is pulled
            ' back. On other screens a position left of or above the screen is pushed in, and one
            ' at or past its right or bottom edge is pulled back to its left or top. For example,
            ' with Left 0 and Width 1920, a saved X of 2000 becomes 0.
            If mDestination.X >= mScreen.Bounds.Left + mScreen.Bounds.Width Then mDestination.X = mScreen.Bounds.Left
            If mDestination.Y >= mScreen.Bounds.Top + mScreen.Bounds.Height Then mDestination.Y = mScreen.Bounds.Top
        Else
            If mDestination.X < mScreen.Bounds.Left Then mDestination.X = mScreen.Bounds.Left
            If mDestination.Y < mScreen.Bounds.Top Then mDestination.Y = mScreen.Bounds.Top
            If mDestination.X >= mScreen.Bounds.Left + mScreen.Bounds.Width Then mDestination.X = mScreen.Bounds.Left
            If mDestination.Y >= mScreen.Bounds.Top + mScreen.Bounds.Height Then mDestination.Y = mScreen.Bounds.Top
        End If

        ' The restored size is capped to the chosen screen.
        If mDestination.Width > mScreen.Bounds.Width Then mDestination.Width = mScreen.Bounds.Width
        If mDestination.Height > mScreen.Bounds.Height Then mDestination.Height = mScreen.Bounds.Height

        ' State holds a FormWindowState number: 0 Normal, 1 Minimized, 2 Maximized. A missing
        ' value gives 0, Normal. Any other number matches no case, so neither state nor bounds are
        ' applied.
        WinState = CInt(Reg.GetValue(True, "Windows\" & MyForm.Name, "State", 0)) 'EN only (documentation)
        Select Case WinState
            Case FormWindowState.Normal
                MyForm.WindowState = FormWindowState.Normal
                MyForm.Activate()
                ' Saved bounds are applied only in the Normal case. Minimized and maximized forms
                ' keep whatever bounds they already have.
                MyForm.SetBounds(mDestination.X, mDestination.Y, mDestination.Width, mDestination.Height)
            Case FormWindowState.Minimized
                MyForm.Activate()
                MyForm.WindowState = FormWindowState.Minimized
            Case FormWindowState.Maximized
                MyForm.Activate()
                MyForm.WindowState = FormWindowState.Maximized

        End Select
        MyForm = Nothing
    End Sub

    Private Shared Function ReadWindowLocation(ByRef GlbForm As Form, ByVal Boundsy As Rectangle) As Rectangle
        On Error Resume Next
        ReadWindowLocation = New Rectangle
        ReadWindowLocation.X = CInt(Reg.GetValue(True, "Windows\" & GlbForm.Name, "Left", Nothing)) 'EN only (documentation)
        ReadWindowLocation.Y = CInt(Reg.GetValue(True, "Windows\" & GlbForm.Name, "Top", Nothing)) 'EN only (documentation)
        ReadWindowLocation.Height = CInt(Mathematic.InRange(400, CLng(Reg.GetValue(True, "Windows\" & GlbForm.Name, "Height", Nothing)), Boundsy.Height)) 'EN only (documentation)
        ReadWindowLocation.Width = CInt(Mathematic.InRange(600, CLng(Reg.GetValue(True, "Windows\" & GlbForm.Name, "Width", Nothing)), Boundsy.Width)) 'EN only (documentation)
    End Function

    'Sizes windows
    Public Shared Sub WindowPositions(ByRef GlbForm As System.Windows.Forms.Form, ByRef Odczyt As Boolean, ByRef AllPos As Boolean)
        On Error Resume Next
        Dim WinState As Integer
        Dim Location As Rectangle
        Dim MyForm As Form

        ' With WindowsPosition off, opening only moves the form to 5,5 and closing saves nothing.
        If Not CBool(Reg.GetValue(True, "Options\WindowsModes", "WindowsPosition", False)) Then 'EN only (documentation)
            If Odczyt = True Then 'Open with standard position
                GlbForm.Left = 5
                GlbForm.Top = 5
            End If
            Exit Sub 'Disable as user hasn't enabled it
        End If

        MyForm = GlbForm
        ' Odczyt True restores the saved placement; False saves the current one.
        If Odczyt = True Then 'Reopening a form external to win32input
            'If key exists for this form
            If Reg.KeyExists(True, "Windows\" & MyForm.Name, Reg.ERegRoot.eRegRoot_HKeyCurrentUser) Then
                '(0 = Normal, 1 = Minimised)
                WinState = CInt(Reg.GetValue(True, "Windows\" & MyForm.Name, "State", 0)) 'EN only (documentation)
                'Old way, read straight from reg
                Location = ReadWindowLocation(GlbForm, Screen.PrimaryScreen.Bounds)
                'Added a checker option to disable screenpositions
                If AllPos Then 'Restore everything (full release where possible)
                    Select Case WinState
                        Case FormWindowState.Normal
                            MyForm.WindowState = FormWindowState.Normal
                            MyForm.Activate()
                            MyForm.SetBounds(Location.X, Location.Y, Location.Width, Location.Height)
                        Case FormWindowState.Minimized
                            MyForm.Activate()
                            MyForm.WindowState = FormWindowState.Minimized
                        Case FormWindowState.Maximized
                            MyForm.Activate()
                            MyForm.WindowState = FormWindowState.Maximized
                    End Select
                Else 'Only restore position, not size
                    MyForm.Activate()
                    ' BoundsSpecified.Location makes the zero width and height be ignored, so only
                    ' the position changes.
                    MyForm.SetBounds(Location.X, Location.Y, 0, 0, BoundsSpecified.Location)
                    If WinState = FormWindowState.Minimized Then
                        MyForm.WindowState = FormWindowState.Minimized
                    End If
                End If
            Else
                'Else clear the form just so we see something..
                MyForm.SetBounds(0, 0, 0, 0, BoundsSpecified.Location)
            End If
        Else 'Exiting a form external to win32input
            MyForm.Activate()
            ' State is always saved. Left and Top are skipped while minimized because Windows
            ' parks a minimized window far off-screen, and saving that would restore it out of
            ' view.
            Reg.SetValue(True, "Windows\" & MyForm.Name, "State", MyForm.WindowState, Microsoft.Win32.RegistryValueKind.DWord) 'EN only (documentation)
            If MyForm.WindowState <> FormWindowState.Minimized Then
                Reg.SetValue(True, "Windows\" & MyForm.Name, "Left", MyForm.Left, Microsoft.Win32.RegistryValueKind.DWord) 'EN only (documentation)
                Reg.SetValue(True, "Windows\" & MyForm.Name, "Top", MyForm.Top, Microsoft.Win32.RegistryValueKind.DWord) 'EN only (documentation)
            End If
            Reg.SetValue(True, "Windows\" & MyForm.Name, "Width", MyForm.Width, Microsoft.Win32.RegistryValueKind.DWord) 'EN only (documentation)
            Reg.SetValue(True, "Windows\" & MyForm.Name, "Height", MyForm.Height, Microsoft.Win32.RegistryValueKind.DWord) 'EN only (documentation)
        End If
        MyForm = Nothing
    End Sub

    Public Shared Sub WinPos(ByVal GlbForm As System.Windows.Forms.Form, ByRef UsePoz As Boolean, ByRef PozXOffset As Integer, ByRef PozYOffset As Integer, ByRef OnTop As Boolean, Optional ByRef UseMouseCoordOffset As Boolean = True)
        On Error Resume Next
        'Move our window to front (on), send to back (off) (on off), optionally move relative to mouse pointer & offset if UsePoz is true
        Dim MyForm As Form
        Dim POZStyle As Integer
        Dim NewX As Integer
        Dim NewY As Integer

        MyForm = GlbForm
        'Value only matters when your messing with POZstyle, whilst using the API to change (but it needs somethign to change)
        POZStyle = 0
        ' POZStyle ends as -1 or -2, the topmost or not-topmost insert-after value SetWindowPos
        ' expects.
        If OnTop = True Then POZStyle += hWnd_TOPMOST Else POZStyle += hWnd_NOTOPMOST
        If UsePoz Then
            If UseMouseCoordOffset Then
                ' Cursor.Position is in screen coordinates, so the offsets are screen pixels from
                ' the pointer.
                NewX = Cursor.Position.X + PozXOffset
                NewY = Cursor.Position.Y + PozYOffset
            Else
                NewX = PozXOffset
                NewY = PozYOffset
            End If
            'does the move, then sets POZStyle again without moving
            SetWindowPos(MyForm.Handle.ToInt32, POZStyle, NewX, NewY, 0, 0, SWP_NOSIZE Or SWP_SHOWWINDOW)
            SetWindowPos(MyForm.Handle.ToInt32, POZStyle, 0, 0, 0, 0, SWP_NOMOVE Or SWP_NOSIZE Or SWP_SHOWWINDOW)
        Else
            MyForm.BringToFront()
            ' NOMOVE and NOSIZE limit this call to changing the z-order and showing the window.
            SetWindowPos(MyForm.Handle.ToInt32, POZStyle, 0, 0, 0, 0, SWP_NOMOVE Or SWP_NOSIZE Or SWP_SHOWWINDOW)
        End If

    End Sub


#End Region

#Region "Common functions"
    Public Shared Function CheckCaptionSyntax(ByVal Kaption As String) As String
        On Error Resume Next
        Declarations.Tempstring = Kaption
        ' Every & is doubled so it shows literally instead of marking a shortcut key, but only
        ' when no "&&" is present yet. "Save & Exit" becomes "Save && Exit", while "A && B & C" is
        ' returned unchanged.
        If InStr(Declarations.Tempstring, "&") > 0 Then
            If InStr(Declarations.Tempstring, "&&") = 0 Then Declarations.Tempstring = Declarations.Tempstring.Replace("&", "&&")
        End If
        Return Declarations.Tempstring
    End Function
#End Region

#Region "Ini Helper Functions"
    Private Declare Unicode Function GetPrivateProfileString Lib "kernel32.dll" Alias "GetPrivateProfileStringW" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    Public Shared IniStrings As String()
    Private Shared Preprocessed As Boolean

    'Preprocess ini/reg for the captions of controls
    Public Shared Sub Preprocess(ByVal IniOnlyFilename As String, ByVal IniSection As String)
        On Error Resume Next
        ' Clearing first means a failed load leaves no strings from an earlier section behind.
        Release()
        Ini.InitCommon(IniOnlyFilename)
        IniStrings = Ini.GetINISection(IniSection)
        ' Only a non-empty section turns on the array lookup. Otherwise GetCaption reads the
        ' language file once per caption.
        If IniStrings.Length > 0 Then
            Preprocessed = True
        Else
            Preprocessed = False
        End If
    End Sub
    Public Shared Sub PreprocessCustom(ByVal IniFilename As String, ByVal IniSection As String)
        On Error Resume Next
        Release()
        Ini.InitCustom(IniFilename)
        IniStrings = Ini.GetINISectionCustom(IniSection)
        If IniStrings.Length > 0 Then
            Preprocessed = True
        Else
            Preprocessed = False
        End If
    End Sub
    Public Shared Sub Release()
        IniStrings = Nothing
        Preprocessed = False
    End Sub

    'get string from ini (check if preprocessing isn't happening first then fallback to slow/old way which is to hit the flash everytime it goes through a caption)
    Public Shared Function GetCaption(ByVal Feature As String, ByVal Position As String, ByVal DefaultLoc As String) As String
        On Error Resume Next
        If Preprocessed Then
            If Position Is Nothing Or Position = "" Then
                Return DefaultLoc
            Else
                Dim MyTemp As String
                ' Position is a 1-based index into IniStrings, so "3" reads IniStrings(2). A
                ' non-numeric or out-of-range Position raises an error that is skipped, MyTemp
                ' stays Nothing and DefaultLoc is returned.
                MyTemp = IniStrings(CInt(Position) - 1)
                If MyTemp Is Nothing Then MyTemp = DefaultLoc
                Return MyTemp
            End If
        Else
            'Can't read individual strings from my ini as these are in binary form, so use the good old API
            Dim CharsRead As Integer
            Dim lpBuffer As String
            Dim lpReturnedString As String
            Dim laenge As Integer

            ' GetPrivateProfileString copies at most 1023 characters plus a terminating null into
            ' this buffer, so longer values come back cut short.
            lpBuffer = Space(1024)
            lpReturnedString = ""
            laenge = lpBuffer.Length
            Dim Location As String
            ' The language file is Lang\<Helper.MyLang>\Interface.dat under the application
            ' folder, read again on every call.
            Location = Path.Combine(My.Application.Info.DirectoryPath, "Lang\" & Helper.MyLang & "\Interface.dat")
            CharsRead = GetPrivateProfileString(Feature, Position, lpReturnedString, lpBuffer, laenge, Location)

            ' The API default passed in is empty, so a missing key reads zero characters and the
            ' trimmed DefaultLoc is returned.
            If CharsRead > 0 Then 'If string found
                Return lpBuffer.Substring(0, CharsRead)
            Else
                Return Trim(DefaultLoc)
            End If
        End If

    End Function

#End Region

End Class
