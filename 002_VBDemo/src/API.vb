''' <summary>
''' Declares user32 text and icon drawing calls and the RECT layout they use, and measures the width
''' of single-line text by asking DrawText to compute a bounding rectangle without drawing anything.
''' </summary>
Module API

#Region "Gráficos y textos"
    Public Const DI_NORMAL As Integer = 3

    Public Const DT_SINGLELINE As Integer = &H20
    Public Const DT_VCENTER As Integer = &H4
    Public Const DT_CENTER As Integer = &H1
    Public Const DT_CALCRECT As Integer = &H400

    Public Function GetTextWidth(ByVal hDC As IntPtr, ByVal Text As String) As Integer
        Dim lpRect As RECT
        ' DT_CALCRECT makes DrawText fill lpRect instead of painting, and a count of -1 tells it
        ' to read the string up to its terminating null.
        DrawText(hDC, Text.Clone, -1, lpRect, DT_SINGLELINE Or DT_CALCRECT)
        ' lpRect starts zeroed, so Right is the text width in pixels for the font currently
        ' selected into hDC.
        Return lpRect.Right
    End Function

    Public Declare Function DrawIconEx Lib "user32" (ByVal hDC As IntPtr, ByVal xLeft As Integer, ByVal yTop As Integer, ByVal hIcon As IntPtr, ByVal cxWidth As Integer, ByVal cyWidth As Integer, ByVal istepIfAniCur As Integer, ByVal hbrFlickerFreeDraw As Integer, ByVal diFlags As Integer) As Integer
    Public Declare Function DrawText Lib "user32" Alias "DrawTextA" (ByVal hDC As IntPtr, <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPStr)> ByVal lpStr As String, ByVal nCount As Integer, ByRef lpRect As RECT, ByVal wFormat As Integer) As Integer
    Public Declare Function SetRect Lib "user32" (ByRef lpRect As RECT, ByVal X1 As Integer, ByVal Y1 As Integer, ByVal X2 As Integer, ByVal Y2 As Integer) As Integer

    ''' <summary>
    ''' The fields stay in Win32 RECT order because DrawText and SetRect take this structure by
    ''' reference.
    ''' </summary>
    Public Structure RECT
        Public Left As Integer
        Public Top As Integer
        Public Right As Integer
        Public Bottom As Integer
    End Structure

#End Region

End Module
