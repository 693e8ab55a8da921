Imports Xunit

Public Class SystemHandlerTests

    ''' <summary>
    ''' These libX11 declarations let the test create real windows on the X server, so the
    ''' enumeration is checked against live window state.
    ''' </summary>
    Private Declare Function XOpenDisplay Lib "libX11.so.6" (name As IntPtr) As IntPtr
    Private Declare Function XDefaultRootWindow Lib "libX11.so.6" (display As IntPtr) As Long
    Private Declare Function XCreateSimpleWindow Lib "libX11.so.6" (display As IntPtr, parent As Long, x As Integer, y As Integer, width As UInteger, height As UInteger, borderWidth As UInteger, border As Long, background As Long) As Long
    Private Declare Function XStoreName Lib "libX11.so.6" (display As IntPtr, window As Long, name As String) As Integer
    Private Declare Function XMapWindow Lib "libX11.so.6" (display As IntPtr, window As Long) As Integer
    Private Declare Function XSetTransientForHint Lib "libX11.so.6" (display As IntPtr, window As Long, owner As Long) As Integer
    Private Declare Function XSync Lib "libX11.so.6" (display As IntPtr, discard As Integer) As Integer

    ''' <summary>
    ''' Opens the default display once per test instance, and every window below is created on this
    ''' connection.
    ''' </summary>
    Private ReadOnly display As IntPtr = XOpenDisplay(IntPtr.Zero)

    Private Function OpenWindow(title As String, mapped As Boolean) As Long
        ' Each window is a 50x50 child of the root window. A Nothing title skips XStoreName and
        ' leaves the window unnamed, and mapped False leaves it unmapped.
        Dim window As Long = XCreateSimpleWindow(display, XDefaultRootWindow(display), 0, 0, 50, 50, 0, 0, 0)
        If title IsNot Nothing Then XStoreName(display, window, title)
        If mapped Then XMapWindow(display, window)
        Return window
    End Function

    <Fact>
    Public Sub FindTopLevelWindowsListsVisibleTitledUnownedWindows()
        Dim notepad As Long = OpenWindow("Notepad", True)
        Dim calculator As Long = OpenWindow("Calculator", True)
        Dim longTitled As Long = OpenWindow(New String("x"c, 600), True)
        Dim untitled As Long = OpenWindow(Nothing, True)
        Dim unmapped As Long = OpenWindow("Hidden", False)
        Dim owned As Long = OpenWindow("Owned", True)
        ' The transient-for hint makes Notepad this window's owner, which is why it is expected
        ' among the rejected windows.
        XSetTransientForHint(display, owned, notepad)
        Dim programManager As Long = OpenWindow("Program Manager", True)
        ' XSync flushes the queued create, name, map and hint requests so the server holds them
        ' all before the enumeration.
        XSync(display, 0)

        Dim hwnd As Integer
        Dim found As New Dictionary(Of Long, String)
        For Each win As SystemHandler.SystemHandler.WindowInfo In New SystemHandler.SystemHandler().FindTopLevelWindows(hwnd)
            ' Dictionary.Add throws on a repeated key, so reporting the same handle twice fails
            ' the test.
            found.Add(win.HWnd, win.Title)
        Next

        Assert.Equal("Notepad", found(notepad))
        Assert.Equal("Calculator", found(calculator))
        ' A 600-character title is expected back as its first 499 characters.
        Assert.Equal(New String("x"c, 499), found(longTitled))
        For Each rejected As Long In {untitled, unmapped, owned, programManager}
            Assert.False(found.ContainsKey(rejected))
        Next
        Assert.Equal(0, hwnd)
    End Sub

End Class
