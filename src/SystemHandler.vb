Imports System.Runtime.InteropServices

Public Class SystemHandler

    ''' <summary>
    ''' Pairs a window handle with the title read from it. FindTopLevelWindows adds one of these to
    ''' its Collection for each window it keeps.
    ''' </summary>
    Public Structure WindowInfo
        Public HWnd As Long
        Public Title As String
    End Structure

    <DllImport("user32", CharSet:=CharSet.Ansi, SetLastError:=True, ExactSpelling:=True)> Private Shared Function IsWindowVisible(hWnd As Integer) As Integer
    End Function

    <DllImport("user32", EntryPoint:="GetWindowTextA", CharSet:=CharSet.Ansi, SetLastError:=True, ExactSpelling:=True)> Private Shared Function GetWindowText(hWnd As Integer, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpString As String, cch As Integer) As Integer
    End Function

    <DllImport("user32", EntryPoint:="GetWindowTextLengthA", CharSet:=CharSet.Ansi, SetLastError:=True, ExactSpelling:=True)> Private Shared Function GetWindowTextLength(hWnd As Integer) As Integer
    End Function

    <DllImport("user32", CharSet:=CharSet.Ansi, SetLastError:=True, ExactSpelling:=True)> Private Shared Function GetDesktopWindow() As Integer
    End Function

    <DllImport("user32", CharSet:=CharSet.Ansi, SetLastError:=True, ExactSpelling:=True)> Private Shared Function GetWindow(hWnd As Integer, wCmd As Integer) As Integer
    End Function

    Public Const GW_OWNER As Short = 4
    Public Const GW_HWNDNEXT As Short = 2
    Public Const GW_HWNDFIRST As Short = 0
    Public Const GW_HWNDLAST As Short = 1
    Public Const GW_HWNDPREV As Short = 3
    Public Const GW_CHILD As Short = 5

    ''' <summary>
    ''' Walks the desktop's child list in z-order and collects only visible, unowned, titled
    ''' windows. The Collection it returns holds WindowInfo values, and after the loop the caller's
    ''' hwnd is left at 0.
    ''' </summary>
    Public Function FindTopLevelWindows(ByRef hwnd As Integer)
        Dim wndCollection As New Collection()
        ' The first child of the desktop window starts the list of top-level windows, and
        ' GW_HWNDNEXT steps through that list until it returns 0.
        hwnd = GetWindow(GetDesktopWindow(), GW_CHILD)

        Do While hwnd <> 0
            If IsVisibleTopWnd(hwnd) Then

                Dim strWindowText As String = WindowTextFromWnd(hwnd)

                ' This is an exact, case-sensitive match, so only a window titled exactly "Program
                ' Manager" is skipped.
                If Not strWindowText.Equals("Program Manager") Then

                    Dim win As WindowInfo

                    win.HWnd = hwnd
                    win.Title = strWindowText
                    wndCollection.Add(win)

                End If
            End If

            hwnd = GetWindow(hwnd, GW_HWNDNEXT)
        Loop


        Return wndCollection
    End Function

    Private Function IsVisibleTopWnd(ByRef hwnd As Integer) As Boolean
        ' A window passes only if its title is non-empty, the visibility call returns nonzero, and
        ' it has no owner. A window whose title read fails gives an empty string here and is
        ' rejected.
        If Not WindowTextFromWnd(hwnd).Equals(String.Empty) AndAlso IsWindowVisible(hwnd) AndAlso GetWindow(hwnd, GW_OWNER).Equals(0) Then
            Return True
        End If
        Return False
    End Function

    ' See if we can find text of window.
    Private Function WindowTextFromWnd(hwnd As Integer) As String
        Const MAXTEXTLEN As Integer = 500

        ' Make a buffer to hold the string.
        Dim lenString As Integer = GetWindowTextLength(hwnd) + 1

        ' Get the string.
        Dim strWindowText As New String(ChrW(0), MAXTEXTLEN)
        ' The length passed includes room for the terminator and is capped at 500. A 7-character
        ' title gives 8 and returns 7, which Substring keeps. Titles longer than 499 characters
        ' come back truncated.
        Dim actChars As Integer = GetWindowText(hwnd, strWindowText, Math.Min(lenString, MAXTEXTLEN))

        ' Return the string.
        Return strWindowText.Substring(0, actChars)
    End Function

End Class
