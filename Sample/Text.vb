' A positioned, colored text label that can be serialized and that draws itself onto a Graphics in
' regular Arial. The drawing size and color come from the FontSize and FontColor members.
Imports System.Runtime.Serialization
<DataContract()> _
Public Class Text

#Region "Members"

    <DataMember()> Private _point As Point
    <DataMember()> Private _text As String
    <DataMember()> Private _size As FontSize
    <DataMember()> Private _color As FontColor

#End Region

#Region "Constructor(s)"
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Starts the label at (0,0) with an empty string. The parameterless constructor sets neither.
    ''' </summary>
    Public Sub New(size As FontSize, color As FontColor)
        _size = size
        _color = color
        _point = New Point
        _text = ""
    End Sub

#End Region


#Region "Properties"

    ''' <summary>
    ''' Writing _point.X changes the stored structure in place only because _point is a field. If
    ''' _point became a property, this assignment would not compile.
    ''' </summary>
    Public Property X As Integer
        Get
            Return _point.X
        End Get
        Set(value As Integer)
            _point.X = value
        End Set
    End Property

    Public Property Y As Integer
        Get
            Return _point.Y
        End Get
        Set(value As Integer)
            _point.Y = value
        End Set
    End Property

    Public Property Content As String
        Get
            Return _text
        End Get
        Set(value As String)
            _text = value
        End Set
    End Property

#End Region

#Region "Functions"

    Public Sub draw(g As Graphics)
        ' The font and brush are created on each call and released right after drawing. The text's
        ' top-left corner goes at (X, Y).
        Dim font As Font = New Font("Arial", _size.Size, FontStyle.Regular)
        Dim brush As New SolidBrush(_color.Color)
        g.DrawString(_text, font, brush, X, Y)

        font.Dispose()
        brush.Dispose()
    End Sub

#End Region

End Class
