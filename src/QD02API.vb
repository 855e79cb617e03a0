Option Strict On

Module QD02Api
    'Error codes returned from API
    Enum QD02_ERR
        OK = 0                  'No error ocurred
        DEVICE_NOT_FOUND = -1   'Specified device not on bus, or no busses enumerated
        DEVICE_OPEN = -2        'Device already opened when QD02_Open() called
        DEVICE_CLOSED = -3      'Device not yet opened, or not there when API called
        READ = -4               'Device didn't return correct # of bytes
        WRITE = -5              'Device didn't accept correct # of bytes
        INVALID_ARG = -6        'Illegal value passed to a QD02_xxx() function
        USB_OPEN = -7           'Can't open USB bus for enumeration
        COMMAND_MISMATCH = -8   'Command/reply header mismatch
        TIMEOUT = -9            'Operation did not complete within time limit
        CREATE_RESOURCE = -10   'Can't create internal software resource
        WAS_SHUTDOWN = -11      'Due to calling QD02_Shutdown()
    End Enum

    Public Const MAX_NUM_DEVICES As Integer = 8
    'Maximum allowed Ringlights on a host computer

    Private Declare Function QD02_ApiVersionRead Lib "OrledQD02" () As Integer

    ''' <summary>
    ''' Maps a DLL return code to display text. Codes not listed give "Unknown error" when negative
    ''' and an empty string when zero or positive, so a non-empty result means a failure.
    ''' </summary>
    Public Function ErrString(ByVal errcode As QD02_ERR) As String
        Select Case (errcode)
            Case QD02_ERR.DEVICE_NOT_FOUND
                Return "Device not found"
            Case QD02_ERR.DEVICE_OPEN
                Return "Device is already open"
            Case QD02_ERR.DEVICE_CLOSED
                Return "Device is not open"
            Case QD02_ERR.READ
                Return "Device read failed"
            Case QD02_ERR.WRITE
                Return "Device write failed"
            Case QD02_ERR.INVALID_ARG
                Return "Invalid function argument"
            Case QD02_ERR.USB_OPEN
                Return "Device could not be opened"
            Case QD02_ERR.COMMAND_MISMATCH
                Return "Command/reply mismatch"
            Case QD02_ERR.TIMEOUT
                Return "Timed out"
            Case QD02_ERR.CREATE_RESOURCE
                Return "Can't create resource"
            Case QD02_ERR.WAS_SHUTDOWN
                Return "Receiver shutdown"
            Case Else
                If (errcode < 0) Then
                    Return "Unknown error"
                Else
                    Return ""
                End If
        End Select
    End Function

    'Return a string indicating current DLL API version
    Public Function GetApiVersionString() As String
        Dim iSwVersion As Integer = QD02_ApiVersionRead()

        ' The version is packed with major in the top byte, minor in the next and letter in the
        ' low byte, and bits 8 to 15 are ignored. For example &H01020003 gives "1.2.3". The letter
        ' is printed as a number, not a character.
        Dim major As Integer = iSwVersion >> 24
        Dim minor As Integer = (iSwVersion >> 16) And &HFF
        Dim letter As Integer = iSwVersion And &HFF

        Return major.ToString() + "." + minor.ToString() + "." + letter.ToString()
    End Function
End Module
