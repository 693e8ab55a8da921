''' <summary>
''' Prints the handle and title of each window that FindTopLevelWindows returns, one line per
''' window.
''' </summary>
Module Program

    Sub Main()
        Dim handler As New SystemHandler.SystemHandler()
        Dim hwnd As Integer

        For Each win As SystemHandler.SystemHandler.WindowInfo In handler.FindTopLevelWindows(hwnd)
            Console.WriteLine("{0}  {1}", win.HWnd, win.Title)
        Next
    End Sub

End Module
