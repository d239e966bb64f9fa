' Stand-in for the Leap Motion SDK (version 2, its .NET 4.0 assembly LeapCSharp.NET4.0.dll) on a
' machine with no device: Controller.Frame() returns a frame with no fingers, as the SDK does when
' no device is connected. Only the members that MainWindow.Update calls, named as in the SDK.
Namespace Leap

    Public Class Controller

        Public Function Frame() As Frame
            Return New Frame()
        End Function

    End Class

    Public Class Frame

        Public ReadOnly Property Fingers As New FingerList()

        ' The box above the device in which the hand is tracked, in millimetres.
        Public ReadOnly Property InteractionBox As New InteractionBox(New Vector(0, 200, 0), 220, 220, 150)

    End Class

    Public Class FingerList
        Inherits List(Of Finger)

        ''' <summary>
        ''' The finger farthest toward the user, that is with the smallest z.
        ''' </summary>
        Public ReadOnly Property Frontmost As Finger
            Get
                Return Me.OrderBy(Function(f) f.StabilizedTipPosition.z).FirstOrDefault()
            End Get
        End Property

    End Class

    Public Class InteractionBox

        Private ReadOnly center As Vector
        Private ReadOnly size As Vector

        Public Sub New(center As Vector, width As Single, height As Single, depth As Single)
            Me.center = center
            Me.size = New Vector(width, height, depth)
        End Sub

        ''' <summary>
        ''' The position within the box, 0 to 1 on each axis; clamped to that range when asked.
        ''' </summary>
        Public Function NormalizePoint(position As Vector, Optional clamp As Boolean = True) As Vector
            Dim axis = Function(p As Single, c As Single, s As Single) As Single
                           Dim n = (p - c) / s + 0.5F
                           Return If(clamp, Math.Min(Math.Max(n, 0.0F), 1.0F), n)
                       End Function
            Return New Vector(axis(position.x, center.x, size.x), axis(position.y, center.y, size.y), axis(position.z, center.z, size.z))
        End Function

    End Class

    Public Class Pointable

        Public Enum Zone
            ZONE_NONE
            ZONE_HOVERING
            ZONE_TOUCHING
        End Enum

        Public Property StabilizedTipPosition As Vector
        Public Property TouchZone As Zone

    End Class

    Public Class Finger
        Inherits Pointable
    End Class

    Public Class Vector

        Public x As Single
        Public y As Single
        Public z As Single

        Public Sub New(x As Single, y As Single, z As Single)
            Me.x = x
            Me.y = y
            Me.z = z
        End Sub

    End Class

End Namespace
