' Stand-in for Managed DirectX's Microsoft.DirectX.Direct3D: the device settings that TMtoImage
' passes, a device that renders nothing, and a texture that holds decoded pixels.
Imports System.Windows.Forms

Namespace Microsoft.DirectX.Direct3D

    Public Enum SwapEffect
        Discard = 1
    End Enum

    Public Enum DepthFormat
        D16 = 80
    End Enum

    Public Enum DeviceType
        Hardware = 1
    End Enum

    <Flags()> _
    Public Enum CreateFlags
        SoftwareVertexProcessing = &H20
    End Enum

    ' Direct3DX's D3DXIMAGE_FILEFORMAT values.
    Public Enum ImageFileFormat
        Bmp = 0
        Jpg = 1
        Tga = 2
        Png = 3
        Dds = 4
        Ppm = 5
        Dib = 6
        Hdr = 7
        Pfm = 8
    End Enum

    Public Class PresentParameters
        Public Windowed As Boolean
        Public SwapEffect As SwapEffect
        Public AutoDepthStencilFormat As DepthFormat
        Public EnableAutoDepthStencil As Boolean
    End Class

    ' Plain stand-in for the Direct3D device: it renders nothing.
    Public Class Device
        Public Sub New(ByVal adapter As Integer, ByVal deviceType As DeviceType, ByVal renderWindow As Control, ByVal behaviorFlags As CreateFlags, ByVal ParamArray presentationParameters() As PresentParameters)
        End Sub
    End Class

    ' Pixels top row first, 4 bytes each in the order B, G, R, A. Dispose releases them.
    Public Class Texture
        Implements IDisposable
        Friend Width As Integer
        Friend Height As Integer
        Friend Pixels() As Byte

        Public Sub Dispose() Implements IDisposable.Dispose
            Pixels = Nothing
        End Sub
    End Class
End Namespace
