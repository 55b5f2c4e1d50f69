' Stand-in for Managed DirectX's Microsoft.DirectX.DirectXException: the error that
' Direct3D and Direct3DX throw, with the HRESULT and its name.
Namespace Microsoft.DirectX

    Public Class DirectXException
        Inherits Exception

        Friend Const InvalidData As Integer = &H88760B59
        Friend Const InvalidCall As Integer = &H8876086C

        Private ReadOnly code As Integer

        Friend Sub New(ByVal message As String, ByVal errorCode As Integer, Optional ByVal inner As Exception = Nothing)
            MyBase.New(message, inner)
            code = errorCode
        End Sub

        Public ReadOnly Property ErrorCode() As Integer
            Get
                Return code
            End Get
        End Property

        Public ReadOnly Property ErrorString() As String
            Get
                If code = InvalidData Then Return "D3DXERR_INVALIDDATA"
                Return "D3DERR_INVALIDCALL"
            End Get
        End Property
    End Class
End Namespace
