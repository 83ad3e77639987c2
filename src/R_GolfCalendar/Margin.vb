' Stores four independent integer margins: left, right, top and bottom. Each is a property that
' reads and writes its private field directly, with no validation, so zero and negative values are
' kept as given.
Option Compare Text

Namespace R_GolfCalendar
''' <summary>
''' Without an access modifier the class is Friend, so only code in the same assembly can use it.
''' </summary>
Class Margin
    Private m_Left As Integer
    Private m_Right As Integer
    Private m_Top As Integer
    Private m_Bottom As Integer
    Property Left() As Integer
        Get
            Return m_Left
        End Get
        Set(ByVal value As Integer)
            m_Left = value
        End Set
    End Property
    Property Right() As Integer
        Get
            Return m_Right
        End Get
        Set(ByVal value As Integer)
            m_Right = value
        End Set
    End Property
    Property Top() As Integer
        Get
            Return m_Top
        End Get
        Set(ByVal value As Integer)
            m_Top = value
        End Set
    End Property
    Property Bottom() As Integer
        Get
            Return m_Bottom
        End Get
        Set(ByVal value As Integer)
            m_Bottom = value
        End Set
    End Property
End Class
End Namespace
