Imports System.IO
Imports System.Runtime.InteropServices
Module MsiMspFiles


    <DllImport("msi.dll", SetLastError:=True)>
    Private Function MsiOpenDatabase(szDatabasePath As String, ByVal phPersist As IntPtr, ByRef phDatabase As IntPtr) As Integer
    End Function

    <DllImport("msi.dll", ExactSpelling:=True)>
    Private Function MsiCreateRecord(cParams As UInteger) As IntPtr
    End Function

    <DllImport("msi.dll", ExactSpelling:=True)>
    Private Function MsiCloseHandle(hAny As IntPtr) As Integer
    End Function

    <DllImport("msi.dll", CharSet:=CharSet.Unicode)>
    Private Function MsiDatabaseOpenViewW(ByVal hDatabase As IntPtr, <MarshalAs(UnmanagedType.LPWStr)> ByVal szQuery As String, ByRef phView As IntPtr) As Integer
    End Function

    <DllImport("msi.dll", CharSet:=CharSet.Unicode)>
    Private Function MsiViewExecute(ByVal hView As IntPtr, ByVal hRecord As IntPtr) As Integer
    End Function

    <DllImport("msi.dll", CharSet:=CharSet.Unicode)>
    Private Function MsiDatabaseCommit(ByVal hDatabase As IntPtr) As Integer
    End Function

    <DllImport("msi.dll", CharSet:=CharSet.Unicode)>
    Private Function MsiRecordSetString(ByVal hRecord As IntPtr, ByVal iField As Integer, ByVal szValue As String) As Integer
    End Function

    <DllImport("msi.dll", CharSet:=CharSet.Unicode)>
    Private Function MsiRecordGetString(ByVal hRecord As IntPtr, ByVal iField As Integer, ByVal szValueBuf As System.Text.StringBuilder, ByRef pcchValueBuf As Integer) As Integer
    End Function

    <DllImport("msi.dll", CharSet:=CharSet.Unicode)>
    Function MsiViewFetch(ByVal hView As Integer, <Out()> ByRef hRecord As Integer) As UInteger
    End Function

    ''' <summary>
    ''' This closes every MSI handle the process has open. The Finally block relies on it instead of
    ''' closing hDb, hView and hRecord one by one.
    ''' </summary>
    <DllImport("msi", CharSet:=CharSet.Auto)>
    Function MsiCloseAllHandles() As Integer
    End Function

    <DllImport("msi.dll")>
    Private Function MsiViewClose(ByVal viewhandle As IntPtr) As Integer
    End Function

    ''' <summary>
    ''' These are the Win32 codes the msi.dll calls return. WINCODE.ToString() puts the member name
    ''' into error texts, for example ERROR_BAD_QUERY_SYNTAX for &amp;H64F, and shows any code
    ''' outside the enum as its decimal number.
    ''' </summary>
    Private Enum WINDOWS_MESSAGE_CODES
        ERROR_SUCCESS = &H0
        ERROR_INVALID_PARAMETER = &H57
        ERROR_NO_MORE_ITEMS = &H103
        ERROR_INSTALL_USEREXIT = &H642
        ERROR_INSTALL_FAILURE = &H643
        ERROR_BAD_CONFIGURATION = &H64A
        ERROR_INSTALL_IN_PROGRESS = &H652
        ERROR_INSTALL_SOURCE_ABSENT = &H64C
        ERROR_UNKNOWN_PRODUCT = &H645
        ERROR_FUNCTION_FAILED = &H65B
        ERROR_INVALID_HANDLE_STATE = &H649
        ERROR_MORE_DATA = &HEA
        ERROR_UNKNOWN_PROPERTY = &H648
        ERROR_CREATE_FAILED = &H65F
        ERROR_OPEN_FAILED = &H6E
        ERROR_BAD_QUERY_SYNTAX = &H64F
    End Enum

    ''' <summary>
    ''' These are persist modes for MsiOpenDatabase, passed as a pointer value. The function uses
    ''' only READONLY for .msi and PATCHFILE for .msp.
    ''' </summary>
    Private Const MSIDBOPEN_READONLY = &H0

    Private Const MSIDBOPEN_TRANSACT = &H1

    Private Const MSIDBOPEN_DIRECT = &H2

    Private Const MSIDBOPEN_CREATE = &H3

    Private Const MSIDBOPEN_CREATEDIRECT = &H4

    Private Const MSIDBOPEN_PATCHFILE = &H20


    '********************************************************************
    Public Function Get_MSI_MSP_Version_For_Compare(pFile As String) As String
        'parameters:
        '   extension (".msi" or ".msp" or other - return error),
        'returns:   version of installer (".msi") or patch (".msp"),
        '*********************************************************************
        Dim query As String = ""
        ' Each handle stays zero until its msi.dll call fills it.
        Dim hDb As IntPtr = IntPtr.Zero
        Dim hRecord As IntPtr = IntPtr.Zero
        Dim hView As IntPtr = IntPtr.Zero
        Dim Ret_value As String = ""
        Dim intqueryFlag As Integer
        Dim WINCODE As WINDOWS_MESSAGE_CODES

        Try
            ' UCase makes the extension check case-insensitive, so "Setup.Msi" takes the MSI
            ' branch. Any other extension returns the wrong-file text before a database is opened.
            If UCase(Path.GetExtension(pFile)) = ".MSI" Then    'MSI FILE
                'Microsoft Windows Installer MSI file
                query = "SELECT `Value` FROM `Property` WHERE `Property` = 'ProductVersion'"
                intqueryFlag = MSIDBOPEN_READONLY
            ElseIf UCase(Path.GetExtension(pFile)) = ".MSP" Then    'MSP FILE
                'Microsoft Windows Installer MSP file
                query = "SELECT `Sequence` FROM `MsiPatchSequence`"
                intqueryFlag = MSIDBOPEN_PATCHFILE
                'Something wrong with file type
            Else
                Return "Falsche Datei"
            End If


            'Open the database for reading.
            WINCODE = MsiOpenDatabase(pFile, New IntPtr(intqueryFlag), hDb)
            If WINCODE <> WINDOWS_MESSAGE_CODES.ERROR_SUCCESS Then
                ' Callers get either a value or a German error text in the same string. They must
                ' check for the "Fehler" prefix before comparing versions.
                Return "Fehler bei MsiOpenDatabase: " & WINCODE.ToString()
            End If

            'Yep, I know what you are saying, but the MSDN sample does it this way, too.
            hRecord = MsiCreateRecord(1) '<---change specific to value of the "Property" DB table.
            WINCODE = MsiDatabaseOpenViewW(hDb, query, hView)
            If WINCODE <> WINDOWS_MESSAGE_CODES.ERROR_SUCCESS Then
                Return "Fehler bei MsiOpenView: " & WINCODE.ToString()
            End If

            WINCODE = MsiViewExecute(hView, hRecord)
            If WINCODE <> WINDOWS_MESSAGE_CODES.ERROR_SUCCESS Then
                Return "Fehler bei MsiViewExecute: " & WINCODE.ToString()
            End If

            ' The buffer starts at 512 characters. A longer value makes MsiRecordGetString return
            ' ERROR_MORE_DATA, which the loop returns as an error.
            Dim bufSize As Integer = 512
            Dim sb As System.Text.StringBuilder = New System.Text.StringBuilder(bufSize)

            ' Each fetch overwrites sb, so after the loop it holds field 1 of the last row. For an
            ' MSI, the key on the Property table gives at most one row. For an MSP, every
            ' MsiPatchSequence row is read and the last Sequence wins. With no rows, the result is
            ' an empty string.
            Do While MsiViewFetch(CInt(hView), hRecord) <> WINDOWS_MESSAGE_CODES.ERROR_NO_MORE_ITEMS
                ' Die Funktion setzt bufSize auf die Länge des gelesenen Werts: jeder Wert bekommt wieder den ganzen Puffer.
                bufSize = sb.Capacity
                WINCODE = MsiRecordGetString(hRecord, 1, sb, bufSize) '<---change specific to value of the "Property" DB table

                If WINCODE <> WINDOWS_MESSAGE_CODES.ERROR_SUCCESS Then
                    Return "Fehler bei MsiRecordGetString: " & WINCODE.ToString()
                End If
            Loop
            Ret_value = ""
            ' The result is built one character at a time and gives the same text as
            ' sb.ToString().
            For i As Integer = 0 To sb.Length - 1
                Ret_value = Ret_value & CStr(sb(i))
            Next
            Return Ret_value
        Catch ex As Exception
            ' An exception from marshalling or the calls becomes a text result, so callers never
            ' see it thrown.
            Return "Fehler = " & ex.Message
        Finally
            ' This also runs after the wrong-file return, where no handle was opened.
            MsiCloseAllHandles()
        End Try
    End Function


End Module
