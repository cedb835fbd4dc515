''' <summary>
''' Holds a project-wide MyDVR reference, imports Win32 SetParent for reparenting windows, and
''' defines page-size and page-selection enums.
''' </summary>
Module MdlMyDVR
    Friend xConeMyDvr As MyDVR
    ''' <summary>
    ''' Returns the previous parent window handle, or zero on failure.
    ''' </summary>
    Public Declare Function SetParent Lib "user32.dll" (ByVal hWndChild As IntPtr, ByVal hWndNewParent As IntPtr) As IntPtr
End Module
    Public Enum enSizePgPDFAG
        Free = 0
        A4 = 1
        A5 = 2
        Carta = 3
    End Enum
    Public Enum enViewFeetPDFAG
        No = 0
        LastPg = 1
        AllPg = 2
    End Enum
    Public Enum enViewHeapPDFAG
        No = 0
        FirstPg = 1
        AllPg = 2
    End Enum
