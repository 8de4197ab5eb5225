' Stand-in for the maker's map drawing library (Ralvaria.Mapping): the things drawn on a map.
Imports Ralvaria.Models

Namespace Ralvaria.Mapping

    ''' <summary>
    ''' A map pixel tied to a GPS position. Stored as JSON, e.g.
    ''' {"point":{"X":100,"Y":100},"latitude":40.0,"longitude":-75.0}; X = -1 / Y = -1 means unused.
    ''' </summary>
    Public Class ReferencePoint
        Public Property point As PointF
        Public Property latitude As Double
        Public Property longitude As Double
    End Class

    ''' <summary>A box on the map (zone or reader) with a name and a count.</summary>
    Public Class MapZoneRect
        Public Property point As PointF
        Public Property count As Integer
        Public Property data As MapViewObjectData
        Public Property nameTextColor As Color = Color.Black
        Public Property nameBgColor As Color = Color.LightYellow
        Public Property iWidth As Integer = 100
        Public Property iHeight As Integer = 50
        Public Property iZOrder As Integer
        Public Property Blink As Boolean

        Public Sub New(pt As PointF, mvo As MapViewObjectData, iCount As Integer)
            point = pt
            data = mvo
            count = iCount
            If mvo IsNot Nothing Then
                If mvo.width > 0 Then iWidth = mvo.width
                If mvo.height > 0 Then iHeight = mvo.height
                iZOrder = mvo.z_order
            End If
        End Sub

        ''' <summary>The name shown in the box.</summary>
        Public ReadOnly Property Name As String
            Get
                Return If(data Is Nothing, "", data.name)
            End Get
        End Property

        ''' <summary>The box in map pixels.</summary>
        Public Function GetBounds() As RectangleF
            Return New RectangleF(point.X, point.Y, Math.Max(iWidth, 1), Math.Max(iHeight, 1))
        End Function
    End Class

    ''' <summary>A named dot on the map (e.g. a door).</summary>
    Public Class MapPointNames
        Public Property name As String
        Public Property point As PointF
        Public Property data As BaseData
        Public Property nameTextColor As Color = Color.Black
        Public Property nameBgColor As Color = Color.White
        Public Property Blink As Boolean

        Public Sub New(sName As String, pt As PointF, record As BaseData)
            name = If(sName, "")
            point = pt
            data = record
        End Sub
    End Class
End Namespace
