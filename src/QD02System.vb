Option Strict On

Class QD02System
#Region ".DLL definitions"
    Private Declare Function QD02_Enumerate Lib "OrledQD02" () As Int32
#End Region

    Public Sub New()

    End Sub

#Region "System-level Errors"
    Public Event SystemError(ByVal ErrCode As Int32, ByVal ErrMsg As String)
#End Region

    'Enumerate all ringlight devices connected
    Public Function EnumerateRinglights() As Int32
        ' A positive value is the bit mask of devices present (bit i = address i); zero or negative
        ' means no usable device.
        Dim ret As Int32 = QD02_Enumerate()

        Select Case ret
            Case Is > 0
                'Bit mask of devices present
                Return ret
            ' An empty bus is reported as DEVICE_NOT_FOUND, and every failure returns 0, so
            ' callers only ever see a mask.
            Case 0
                'Nothing found -- return error
                ret = QD02Api.QD02_ERR.DEVICE_NOT_FOUND
                RaiseEvent SystemError(ret, QD02Api.ErrString(CType(ret, QD02Api.QD02_ERR)))
                Return 0
            Case Else
                'Some other error
                RaiseEvent SystemError(ret, QD02Api.ErrString(CType(ret, QD02Api.QD02_ERR)))
                Return 0
        End Select
    End Function
End Class
