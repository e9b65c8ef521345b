Imports Spotlight
Imports System.Runtime.InteropServices

Namespace Global.Microsoft.VisualBasic.Compatibility.VB6

    ''' <summary>
    ''' Values are fixed VB6 runtime error numbers rather than a sequence, so every member must keep
    ''' its explicit value.
    ''' </summary>
    Friend Enum Errors
        IllegalFuncCall = 5
        OutOfMemory = 7
        OutOfBounds = 9
        TypeMismatch = 13
        DevUnavailable = 68   'Device unavailable
        FileNotFound = 53   'File not found
        PathNotFound = 76   'An invalid path was specified.
        ResourceIDNotFound = 326
        CArrIllegalIndex = 340    '340 - Control array element " & Index & " does not exist
        CArrCantAlloc = 341    '341 - Unable to allocate control array element
        CArrObjectNotArray = 343    '343 - Object is not an array (object is not a control array)
        CArrObjectAlreadyLoaded = 360    '360 - Object already loaded.
        CArrLdStaticControl = 362    '362 - Could not load control " & Name
        PropIllegalValue = 380    '380 - Invalid property value.
        InvalidPropertyArrayIndex = 381    '381 - Invalid property array index.
        InvalidPictureType = 485    '485 - Invalid picture type.
    End Enum

    ''' <summary>
    ''' Implicit values give Modeless 0 and Modal 1, the same numbers VB6 uses for a form's show
    ''' style.
    ''' </summary>
    Public Enum FormShowConstants
        Modeless
        Modal
    End Enum

    Public Enum LoadResConstants
        ResBitmap
        ResIcon
        ResCursor
    End Enum

    ''' <summary>
    ''' Explicit values match the VB6 ScaleMode numbers and must not be renumbered.
    ''' </summary>
    Public Enum ScaleMode
        Points = 2
        Characters = 4
        Inches = 5
        Millimeters = 6
        Centimeters = 7
        Himetric = 8
    End Enum

    ''' <summary>
    ''' Bit flags: Shift plus Ctrl is 1 Or 2 = 3, and each key is tested with And.
    ''' </summary>
    Public Enum ShiftConstants As Integer
        ShiftMask = 1    'Const vbShiftMask& = &H1
        CtrlMask = 2    'Const vbCtrlMask& = &H2
        AltMask = 4    'Const vbAltMask& = &H4
    End Enum

    ''' <summary>
    ''' Bit flags like ShiftConstants: left plus right is 1 Or 2 = 3.
    ''' </summary>
    Public Enum MouseButtonConstants As Integer
        LeftButton = 1    'MouseButtonConstants.vbLeftButton = &H1
        RightButton = 2    'MouseButtonConstants.vbRightButton = &H2
        MiddleButton = 4    'MouseButtonConstants.vbMiddleButton = &H4
    End Enum

    Public Enum ZOrderConstants
        BringToFront
        SendToBack
    End Enum

    ''' <summary>
    ''' Holds Win32 constants, P/Invoke declarations and marshaling layouts for the picture, font,
    ''' message, drive and file calls in this namespace.
    ''' </summary>
    Friend NotInheritable Class NativeMethods

        Friend Const IMAGE_ICON As Integer = 1
        Friend Shared NullIntPtr As New IntPtr(0)
        Friend Shared InvalidIntPtr As New IntPtr(-1)
        Friend Const MAX_PATH As Integer = 260
        Friend Const LOGPIXELSX As Integer = 88
        Friend Const LOGPIXELSY As Integer = 90

        Friend Const FW_BOLD As Integer = 700
        Friend Const FW_NORMAL As Integer = 400

        ''' <summary>
        ''' The S suffix makes this a Short literal that widens to Integer; &amp;H400S is 1024.
        ''' </summary>
        Friend Const WM_USER As Integer = &H400S
        ''' <summary>
        ''' Evaluates to &amp;H400 + &amp;H1C00 = &amp;H2000.
        ''' </summary>
        Friend Const WM_REFLECT As Integer = WM_USER + &H1C00
        Friend Const WM_COMMAND As Integer = &H111
        ''' <summary>
        ''' &amp;HBS is the Short literal &amp;HB, which is 11; the trailing S is a type suffix, not
        ''' a hex digit.
        ''' </summary>
        Friend Const WM_SETREDRAW As Integer = &HBS

        Friend Const CBN_DROPDOWN As Integer = 7
        Friend Const CBN_CLOSEUP As Integer = 8
        Friend Const CBN_SELENDCANCEL As Integer = 10

        Friend Const DRIVE_CDROM As Integer = 5
        Friend Const DRIVE_FIXED As Integer = 3
        Friend Const DRIVE_RAMDISK As Integer = 6
        Friend Const DRIVE_REMOTE As Integer = 4
        Friend Const DRIVE_REMOVABLE As Integer = 2

        Friend Const FILE_ATTRIBUTE_DIRECTORY As Integer = &H10%
        Friend Const FILE_ATTRIBUTE_HIDDEN As Integer = &H2%
        Friend Const FILE_ATTRIBUTE_SYSTEM As Integer = &H4%
        Friend Const FILE_ATTRIBUTE_READONLY As Integer = &H1%
        Friend Const FILE_ATTRIBUTE_ARCHIVE As Integer = &H20%

        Friend Const NO_ERROR As Integer = 0

        ''' <summary>
        ''' These hex literals have the high bit set, so VB stores them as negative Integers with
        ''' the same bit pattern as the HRESULT values that native calls return.
        ''' </summary>
        Friend Const DISP_E_EXCEPTION As Integer = &H80020009
        Friend Const DISP_E_TYPEMISMATCH As Integer = &H80028CA0
        Friend Const DISP_E_BADVARTYPE As Integer = &H80020008

        ''' <summary>
        ''' Short literals again: &amp;H100CS is 4108 and &amp;H100DS is 4109.
        ''' </summary>
        Friend Const LOCALE_IFIRSTDAYOFWEEK As Integer = &H100CS
        Friend Const LOCALE_IFIRSTWEEKOFYEAR As Integer = &H100DS

        Friend Const LCID_US_ENGLISH As Integer = &H409S

        Friend Declare Auto Function GetDeviceCaps Lib "gdi32" (ByVal hDC As IntPtr, ByVal nIndex As Integer) As Integer
        Friend Declare Auto Function GetDC Lib "user32" (ByVal hWnd As IntPtr) As IntPtr
        Friend Declare Auto Function ReleaseDC Lib "user32" (ByVal hWnd As IntPtr, ByVal hDC As IntPtr) As Integer
        ''' <summary>
        ''' PostMessage queues the message and returns at once, while SendMessage waits for the
        ''' window procedure and returns its result.
        ''' </summary>
        Friend Declare Auto Function PostMessage Lib "user32" (ByVal hWnd As IntPtr, ByVal msg As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Boolean
        Friend Declare Auto Function SendMessage Lib "user32" (ByVal hWnd As IntPtr, ByVal msg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As IntPtr
        Friend Declare Auto Function WNetGetConnection Lib "mpr.dll" (ByVal lpszLocalName As String, ByVal lpszRemoteName As String, ByRef cbRemoteName As Integer) As Integer
        ''' <summary>
        ''' Bound to the ANSI entry point, so the drive string is marshaled as single-byte
        ''' characters regardless of the Auto declarations around it.
        ''' </summary>
        Friend Declare Function GetDriveType Lib "kernel32" Alias "GetDriveTypeA" (ByVal strDrive As String) As Integer
        Friend Declare Auto Function GetVolumeInformation Lib "kernel32" (ByVal lpRootPathName As String, ByVal lpVolumeNameBuffer As String, ByVal nVolumeNameSize As Integer, ByVal lpVolumeSerialNumber As Integer, ByVal lpMaximumComponentLength As Integer, ByVal lpFileSystemFlags As Integer, ByVal lpFileSystemNameBufferDummy As Integer, ByVal nFileSystemNameSize As Integer) As Integer
        ''' <summary>
        ''' On failure FindFirstFile returns INVALID_HANDLE_VALUE, which equals InvalidIntPtr (-1);
        ''' a valid handle is advanced with FindNextFile and must be released with FindClose.
        ''' </summary>
        Friend Declare Auto Function FindFirstFile Lib "kernel32" (ByVal lpFileName As String, ByRef lpFindFileData As WIN32_FIND_DATA) As IntPtr
        Friend Declare Auto Function FindNextFile Lib "kernel32" (ByVal hFindFile As IntPtr, ByRef lpFindFileData As WIN32_FIND_DATA) As Boolean
        Friend Declare Auto Function FindClose Lib "kernel32" (ByVal hFindFile As IntPtr) As Boolean
        ''' <summary>
        ''' pvariant must point to unmanaged memory holding a VARIANT that VariantInit has prepared
        ''' and VariantClear later releases; the formatted text comes back as a BSTR in sb.
        ''' </summary>
        Friend Declare Unicode Function VarFormat Lib "oleaut32.dll" (ByVal pvariant As IntPtr, ByVal sFmt As String, ByVal dow As Integer, ByVal woy As Integer, ByVal dwFlags As Integer, <MarshalAs(UnmanagedType.BStr)> ByRef sb As String) As Integer
        Friend Declare Sub VariantInit Lib "oleaut32.dll" (ByVal pObject As IntPtr)
        Friend Declare Sub VariantClear Lib "oleaut32.dll" (ByVal pObject As IntPtr)
        ''' <summary>
        ''' The ANSI call writes into lpLCData, so the string passed in must already be at least
        ''' cchData characters long.
        ''' </summary>
        Friend Declare Function GetLocaleInfo Lib "kernel32" Alias "GetLocaleInfoA" (ByVal lcid As Integer, ByVal LCType As Integer, ByVal lpLCData As String, ByVal cchData As Integer) As Integer
        Friend Declare Function GetUserDefaultLCID Lib "kernel32" () As Integer

        Friend NotInheritable Class CommonHandles
            ' Start with 1024 maximum handles, and 50% expense and 50% allocation increase rates.
            ' We start at a higher value because this is generally more efficient than waiting
            ' for several GCs to occur in our collector.
            Public Shared ReadOnly GDI As Integer = HandleCollector.RegisterType("GDI", 90, 50)
        End Class

        Friend Class Ole
            Public Const PICTYPE_UNINITIALIZED As Integer = (-1)
            Public Const PICTYPE_NONE As Integer = 0
            Public Const PICTYPE_BITMAP As Integer = 1
            Public Const PICTYPE_METAFILE As Integer = 2
            Public Const PICTYPE_ICON As Integer = 3
            Public Const PICTYPE_ENHMETAFILE As Integer = 4

            Public Const STATFLAG_DEFAULT As Integer = 0
            Public Const STATFLAG_NONAME As Integer = 1
        End Class

        <StructLayout(LayoutKind.Sequential)> _
        Friend Class PICTDESCbmp
            ''' <summary>
            ''' OleCreateIPictureIndirect does not copy this field; it measures the value-type
            ''' structure with Marshal.SizeOf instead.
            ''' </summary>
            Friend cbSizeOfStruct As Integer = 20
            Friend picType As Integer = Ole.PICTYPE_BITMAP
            Friend hbitmap As IntPtr = IntPtr.Zero
            Friend hpalette As IntPtr = IntPtr.Zero
            Friend unused As Integer = 0

            Public Sub New(ByVal bmp As System.Drawing.Bitmap)
                ' GetHbitmap creates a new GDI bitmap on every call; unlike the icon copy, it is
                ' not counted by HandleCollector.
                hbitmap = bmp.GetHbitmap()
            End Sub
        End Class

        <StructLayout(LayoutKind.Sequential)> _
        Friend Class PICTDESCicon
            Friend cbSizeOfStruct As Integer = 20
            Friend picType As Integer = Ole.PICTYPE_ICON
            Friend hicon As IntPtr = IntPtr.Zero
            Friend hpalette As IntPtr = IntPtr.Zero
            Friend unused2 As Integer = 0

            Public Sub New(ByVal icon As System.Drawing.Icon)
                ' The icon is copied at its own size with flags 0, and the copy is counted under
                ' the GDI handle type through SafeNativeMethods.CopyImage.
                hicon = SafeNativeMethods.CopyImage(icon.Handle, IMAGE_ICON, icon.Size.Width, icon.Size.Height, 0)
            End Sub
        End Class

        <StructLayout(LayoutKind.Sequential)> _
        Friend Class PICTDESCemf
            Friend cbSizeOfStruct As Integer = 20
            Friend picType As Integer = Ole.PICTYPE_ENHMETAFILE
            Friend hmeta As IntPtr = IntPtr.Zero
            Friend unused1 As Integer = 0
            Friend unused2 As Integer = 0

            Public Sub New(ByVal metafile As System.Drawing.Imaging.Metafile)
                ' The enhanced metafile handle is taken from the Metafile object when the
                ' descriptor is built.
                hmeta = metafile.GetHenhmetafile()
            End Sub
        End Class

        ''' <summary>
        ''' Counts live native handles per registered type in a shared array; RegisterType must run
        ''' before Add or Remove uses the returned type number.
        ''' </summary>
        Friend NotInheritable Class HandleCollector
            Private Shared m_handleTypes As HandleType() = Nothing
            Private Shared m_handleTypeCount As Integer = 0
            Friend Shared Function Add(ByVal handle As IntPtr, ByVal type As Integer) As IntPtr
                ' type is the one-based number from RegisterType; 0 or a number never returned
                ' gives an index outside the array.
                m_handleTypes(type - 1).Add(handle)
                Return handle
            End Function
            Friend Shared Function RegisterType(ByVal typeName As String, ByVal expense As Integer, ByVal initialThreshold As Integer) As Integer
                ' The lock on the type object serializes registrations, so two callers cannot
                ' claim the same slot.
                SyncLock GetType(HandleCollector)
                    ' The array starts as Nothing and grows by ten slots whenever it is full;
                    ' ReDim with upper bound 10 yields 11 elements, so the next growth happens at
                    ' the twelfth registration.
                    If m_handleTypeCount = 0 OrElse m_handleTypeCount = m_handleTypes.Length Then
                        ReDim Preserve m_handleTypes(m_handleTypeCount + 10)
                    End If
                    m_handleTypes(m_handleTypeCount) = New HandleType(typeName, expense, initialThreshold)
                    m_handleTypeCount = m_handleTypeCount + 1
                    ' Returns the count after the increment, so the first type gets 1, which Add
                    ' and Remove turn back into index 0.
                    Return m_handleTypeCount
                End SyncLock
            End Function
            Friend Shared Function Remove(ByVal handle As IntPtr, ByVal type As Integer) As IntPtr
                ' Only the count is adjusted; the handle is returned unchanged, and releasing it
                ' is left to the caller.
                Return (m_handleTypes(type - 1).Remove(handle))
            End Function
            Private Class HandleType
                Public Sub New()
                End Sub
                Public Sub New(ByVal Name As String, ByVal expense As Integer, ByVal initialThreshold As Integer)
                    m_name = Name
                    m_threshHold = initialThreshold
                    m_handleCount = 0
                    ' An expense of 90 stores 10, the percentage by which the threshold grows past
                    ' the current count after each collection.
                    m_deltaPercent = 100 - expense
                End Sub

                Public Sub Add(ByVal handle As IntPtr)
                    ' Monitor locks are re-entrant, so NeedCollection and Collected can lock Me
                    ' again while Add holds the lock.
                    SyncLock Me
                        m_handleCount = m_handleCount + 1
                        If NeedCollection() Then
                            ' A full collection lets unreachable objects that own handles be
                            ' finalized; the count itself only drops through Remove.
                            GC.Collect()
                            Collected()
                        End If
                    End SyncLock
                End Sub

                Public Sub Collected()
                    SyncLock Me
                        ' With the GDI settings, the 51st handle exceeds 50, and the new threshold
                        ' is 51 + CInt(5.1) = 56, so the next collection comes at the 57th handle.
                        m_threshHold = m_handleCount + CInt(m_handleCount * m_deltaPercent / 100)
                    End SyncLock
                End Sub

                Public Function GetHandleCount() As Integer
                    SyncLock Me
                        Return ((m_handleCount))
                    End SyncLock
                End Function

                Public Function NeedCollection() As Boolean
                    SyncLock Me
                        ' The test is strictly greater, so a count equal to the threshold does not
                        ' trigger a collection.
                        Return m_handleCount > m_threshHold
                    End SyncLock
                End Function

                Public Function Remove(ByVal handle As IntPtr) As IntPtr
                    SyncLock Me
                        m_handleCount = m_handleCount - 1
                        Return handle
                    End SyncLock
                End Function

                Public ReadOnly m_name As String
                Private m_threshHold As Integer
                Private m_handleCount As Integer
                Private ReadOnly m_deltaPercent As Integer
            End Class
        End Class

        <StructLayout(LayoutKind.Sequential)> _
        Friend Structure FILETIME
            Friend dwLowDateTime As Integer
            Friend dwHighDateTime As Integer
        End Structure

        ''' <summary>
        ''' Passed by reference to OleCreateFontIndirect; structures default to sequential layout,
        ''' and the Boolean fields marshal as 4-byte BOOL values.
        ''' </summary>
        Friend Structure FONTDESC
            Public cbSizeOfStruct As Integer
            <MarshalAs(UnmanagedType.LPTStr)> Public lpstrName As String
            ''' <summary>
            ''' Long, 64 bits, to match the OLE CY type, which holds the point size scaled by
            ''' 10,000.
            ''' </summary>
            Public cySize As Long
            Public sWeight As Short
            Public sCharset As Short
            Public fItalic As Boolean
            Public fUnderline As Boolean
            Public fStrikethrough As Boolean
        End Structure

        Public Delegate Sub HandleChangeEventHandler(ByVal handleType As String, ByVal handleValue As IntPtr, ByVal currentHandleCount As Integer)

        <StructLayout(LayoutKind.Sequential)> Friend Structure LOGFONT
            Public lfHeight As Integer
            Public lfWidth As Integer
            Public lfEscapement As Integer
            Public lfOrientation As Integer
            Public lfWeight As Integer
            Public lfItalic As Byte
            Public lfUnderline As Byte
            Public lfStrikeOut As Byte
            Public lfCharSet As Byte
            Public lfOutPrecision As Byte
            Public lfClipPrecision As Byte
            Public lfQuality As Byte
            Public lfPitchAndFamily As Byte
            ''' <summary>
            ''' The face name is marshaled inline as a fixed buffer of 32 characters.
            ''' </summary>
            <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=32)> Public lfFactName As String
        End Structure

        ''' <summary>
        ''' CharSet.Auto makes the two inline strings Unicode or ANSI to match the Auto-declared
        ''' FindFirstFile and FindNextFile.
        ''' </summary>
        <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Auto)> _
        Friend Structure WIN32_FIND_DATA
            Friend dwFileAttributes As Integer
            Friend ftCreationTime As FILETIME
            Friend ftLastAccessTime As FILETIME
            Friend ftLastWriteTime As FILETIME
            Friend nFileSizeHigh As Integer
            Friend nFileSizeLow As Integer
            Friend dwReserved0 As Integer
            Friend dwReserved1 As Integer
            ''' <summary>
            ''' The inline buffers are MAX_PATH (260) and 14 characters; longer text is truncated
            ''' when marshaled.
            ''' </summary>
            <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=MAX_PATH)> _
            Friend cFileName As String
            <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=14)> _
            Friend cAlternateFileName As String
        End Structure

        ''' <summary>
        ''' Value-type mirrors of the PICTDESC classes passed by reference to
        ''' OleCreatePictureIndirect; fields that OleCreateIPictureIndirect does not set stay zero.
        ''' </summary>
        <StructLayout(LayoutKind.Sequential)> _
        Friend Structure structPICTDESCbmp
            Public cbSizeOfStruct As Integer
            Public picType As Integer
            Public hbitmap As IntPtr
            Public hpalette As IntPtr
            Public unused1 As Integer
        End Structure

        <StructLayout(LayoutKind.Sequential)> _
        Friend Structure structPICTDESCemf
            Public cbSizeOfStruct As Integer
            Public picType As Integer
            Public hmeta As IntPtr
            Public unused1 As Integer
            Public unused2 As Integer
        End Structure

        <StructLayout(LayoutKind.Sequential)> _
        Friend Structure structPICTDESCicon
            Public cbSizeOfStruct As Integer
            Public picType As Integer
            Public hicon As IntPtr
            Public unused1 As Integer
            Public unused2 As Integer
        End Structure

    End Class

    Friend NotInheritable Class SafeNativeMethods
        ''' <summary>
        ''' Builds an OLE font from FONTDESC and returns the interface named by iid as an Object.
        ''' </summary>
        Friend Declare Sub API_OleCreateIFontIndirect Lib "oleaut32.dll" Alias "OleCreateFontIndirect" (<[In]()> ByRef fd As NativeMethods.FONTDESC, <[In]()> ByRef iid As Guid, <Out(), MarshalAs(UnmanagedType.Interface)> ByRef ifont As Object)

        ' Formal conversion determined by PictureTypeConstants enum.
        '
        ' Bitmap
        '
        Private Declare Sub API_OleCreateIPictureIndirect_Bitmap Lib "oleaut32.dll" Alias "OleCreatePictureIndirect" (<[In]()> ByRef pictdesc As NativeMethods.structPICTDESCbmp, ByRef iid As Guid, _
            ByVal fOwn As Boolean, _
            <Out(), MarshalAs(UnmanagedType.Interface)> ByRef ipict As Object)
        '
        ' Icon
        '
        Private Declare Sub API_OleCreateIPictureIndirect_Icon Lib "oleaut32.dll" Alias "OleCreatePictureIndirect" (<[In]()> ByRef pictdesc As NativeMethods.structPICTDESCicon, ByRef iid As Guid, _
            ByVal fOwn As Boolean, _
            <Out(), MarshalAs(UnmanagedType.Interface)> ByRef ipict As Object)
        '
        ' Enhanced metafile
        '
        Private Declare Sub API_OleCreateIPictureIndirect_Emf Lib "oleaut32.dll" Alias "OleCreatePictureIndirect" (<[In]()> ByRef pictdesc As NativeMethods.structPICTDESCemf, ByRef iid As Guid, _
            ByVal fOwn As Boolean, _
            <Out(), MarshalAs(UnmanagedType.Interface)> ByRef ipict As Object)

        ''' <summary>
        ''' Raw CopyImage entry point; callers go through the CopyImage wrapper below so each new
        ''' handle is counted.
        ''' </summary>
        Private Declare Function IntCopyImage Lib "user32.dll" Alias "CopyImage" (ByVal hImage As IntPtr, ByVal uType As Integer, ByVal cxDesired As Integer, ByVal cyDesired As Integer, ByVal fuFlags As Integer) As IntPtr

        Friend Shared Function CopyImage(ByVal hImage As IntPtr, ByVal uType As Integer, ByVal cxDesired As Integer, ByVal cyDesired As Integer, ByVal fuFlags As Integer) As IntPtr
            ' The result is counted even when it is IntPtr.Zero, so a failed copy still raises the
            ' GDI count.
            Return NativeMethods.HandleCollector.Add(IntCopyImage(hImage, uType, cxDesired, cyDesired, fuFlags), NativeMethods.CommonHandles.GDI)
        End Function

        ''' <summary>
        ''' Dispatches on the picType field, then casts objPictDesc to the matching class; if the
        ''' field no longer matches the class, the cast throws InvalidCastException.
        ''' </summary>
        Friend Shared Function OleCreateIPictureIndirect(ByRef objPictDesc As Object, ByRef iid As Guid, ByVal fOwn As Boolean) As Object
            Dim retIPicture As Object = Nothing
            Dim picType As Integer = GetPicType(objPictDesc)
            Select Case picType
                Case NativeMethods.Ole.PICTYPE_ICON
                    Dim picIcon As NativeMethods.PICTDESCicon = CType(objPictDesc, NativeMethods.PICTDESCicon)
                    Dim pictdesc As New NativeMethods.structPICTDESCicon
                    ' The size comes from the marshaled value-type layout rather than the constant
                    ' 20 stored in the class.
                    pictdesc.cbSizeOfStruct = System.Runtime.InteropServices.Marshal.SizeOf(pictdesc)
                    pictdesc.picType = picIcon.picType
                    pictdesc.hicon = picIcon.hicon
                    ' With fOwn True, the OLE picture takes ownership of the handle and destroys
                    ' it when released.
                    API_OleCreateIPictureIndirect_Icon(pictdesc, iid, fOwn, retIPicture)
                Case NativeMethods.Ole.PICTYPE_ENHMETAFILE
                    Dim picEmf As NativeMethods.PICTDESCemf = CType(objPictDesc, NativeMethods.PICTDESCemf)
                    Dim ppictDesc As New NativeMethods.structPICTDESCemf
                    ppictDesc.cbSizeOfStruct = System.Runtime.InteropServices.Marshal.SizeOf(ppictDesc)
                    ppictDesc.picType = picEmf.picType
                    ppictDesc.hmeta = picEmf.hmeta
                    API_OleCreateIPictureIndirect_Emf(ppictDesc, iid, fOwn, retIPicture)
                Case NativeMethods.Ole.PICTYPE_BITMAP
                    Dim picBmp As NativeMethods.PICTDESCbmp = CType(objPictDesc, NativeMethods.PICTDESCbmp)
                    Dim ppictDesc As New NativeMethods.structPICTDESCbmp
                    ppictDesc.cbSizeOfStruct = System.Runtime.InteropServices.Marshal.SizeOf(ppictDesc)
                    ppictDesc.picType = picBmp.picType
                    ppictDesc.hbitmap = picBmp.hbitmap
                    ppictDesc.hpalette = picBmp.hpalette
                    API_OleCreateIPictureIndirect_Bitmap(ppictDesc, iid, fOwn, retIPicture)
                ' Unknown objects also arrive here, because GetPicType reports PICTYPE_NONE (0)
                ' for them.
                Case NativeMethods.Ole.PICTYPE_UNINITIALIZED, NativeMethods.Ole.PICTYPE_NONE
                    'AxHost.PictureHolder.OleCreateIPictureIndirect: Should not be called with PICTYPE_UNINITIALIZED or PICTYPE_NONE
                    Return Nothing
            End Select
            ' A picType matching no case, such as PICTYPE_METAFILE (2), leaves retIPicture as
            ' Nothing.
            Return retIPicture
        End Function

        ''' <summary>
        ''' Reads picType from whichever PICTDESC class objPictDesc is; Nothing or any other object
        ''' falls through every test and returns the Integer default 0, which equals PICTYPE_NONE.
        ''' </summary>
        Private Shared Function GetPicType(ByRef objPictDesc As Object) As Integer
            Try

                Dim oPictIconSupportCheck As NativeMethods.PICTDESCicon
                Dim oPictEMFSupportCheck As NativeMethods.PICTDESCemf
                Dim oPictBMPSupportCheck As NativeMethods.PICTDESCbmp

                ' The three TypeOf tests are exclusive because the classes are unrelated, so their
                ' order does not change the result.
                If TypeOf objPictDesc Is NativeMethods.PICTDESCbmp Then
                    oPictBMPSupportCheck = CType(objPictDesc, NativeMethods.PICTDESCbmp)
                    Return oPictBMPSupportCheck.picType
                ElseIf TypeOf objPictDesc Is NativeMethods.PICTDESCicon Then
                    oPictIconSupportCheck = CType(objPictDesc, NativeMethods.PICTDESCicon)
                    Return oPictIconSupportCheck.picType
                ElseIf TypeOf objPictDesc Is NativeMethods.PICTDESCemf Then
                    oPictEMFSupportCheck = CType(objPictDesc, NativeMethods.PICTDESCemf)
                    Return oPictEMFSupportCheck.picType

                End If
            Catch ex As Exception
                ' Any exception during the checks is reported as PICTYPE_NONE, so
                ' OleCreateIPictureIndirect returns Nothing rather than failing.
                Return NativeMethods.Ole.PICTYPE_NONE
            End Try

        End Function
    End Class

End Namespace
